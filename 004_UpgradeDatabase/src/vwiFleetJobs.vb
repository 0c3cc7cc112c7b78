''' <summary>
''' Scripts a plain view over raldaVia_Jobs, with no schema binding and no index.
''' </summary>
Public Class vwiFleetJobs
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwiFleetJobs", pSource, pTarget)
    Me.IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    ' A version below 1.0.142 drops nothing and returns an empty string, so 1.0.141 skips the view
    ' while 1.0.142 or 1.0.200 build it.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.142") Then
      MyBase.Drop_Object()
      sbSql.AppendLine("CREATE VIEW [dbo].[vwiFleetJobs] AS")
      sbSql.AppendLine("    SELECT Id, CustomerId, ParentId, HandsetNumber, SchedDate, SchedStart, CJobTypeRef, CSAddr1, CSAddr2, CSAddr3, CSCity, CSState, CSPostalCode, TotalValue, JobInstructions, RecordTimestamp, SentTimestamp, ToBeRemoved")
      sbSql.AppendLine("    FROM dbo.raldaVia_Jobs")
    End If
    Return sbSql.ToString
  End Function

End Class
