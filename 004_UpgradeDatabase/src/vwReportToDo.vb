''' <summary>
''' Supplies the SQL for the vwReportToDo view, which lists each to-do with its assigned user's
''' initials, due date, description, priority label and completion flag. From version 1.0.98 it
''' calls Drop_Object and returns the CREATE VIEW text.
''' </summary>
Public Class vwReportToDo
  Inherits TableBase

  Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportToDo", pSource, pTarget)
    IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim lSql As New System.Text.StringBuilder
    If New System.Version(pCheckVerision) >= New System.Version("1.0.98") Then
      Drop_Object()

      lSql.AppendLine("CREATE VIEW [dbo].[vwReportToDo] AS")
      lSql.AppendLine("SELECT     tblUser.UInitial AS [Assigned To], tblToDo.TDueDate AS [Due Date], tblToDo.TDescription AS Description, ")
      ' A TPriority outside 1–3 yields NULL, because the CASE has no ELSE.
      lSql.AppendLine("                      CASE [TPriority] WHEN 1 THEN 'Low' WHEN 2 THEN 'Normal' WHEN 3 THEN 'High' END AS Priority, dbo.fnFormatYesNo(tblToDo.TComplete) AS Complete")
      lSql.AppendLine("FROM         tblToDo INNER JOIN")
      lSql.AppendLine("                      tblUser ON tblToDo.UserId = tblUser.UserId")
    End If
    Return lSql.ToString
  End Function

End Class
