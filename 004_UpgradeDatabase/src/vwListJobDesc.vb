''' <summary>
''' Defines a view of the distinct non-empty CJobDesc values from non-deleted tblCustomer rows that
''' have a ParentId. It is built only from version 1.0.190.
''' </summary>
Public Class vwListJobDesc
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListJobDesc", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.190") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwListJobDesc] AS ")
            sql.AppendLine("    SELECT CJobDesc FROM dbo.tblCustomer")
            sql.AppendLine("    WHERE (NOT (ParentId IS NULL)) AND Deleted = 0")
            sql.AppendLine("    GROUP BY CJobDesc")
            ' The filter sits in HAVING on the grouped column. LEN ignores trailing spaces, so a
            ' description made only of spaces is excluded as well.
            sql.AppendLine("    HAVING (NOT (CJobDesc IS NULL) AND LEN(CJobDesc) > 0)")
        End If
        Return sql.ToString()
    End Function

End Class
