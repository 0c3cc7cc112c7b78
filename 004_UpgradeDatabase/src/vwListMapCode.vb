''' <summary>
''' Defines a view of the distinct, non-null CMapCode values from tblCustomer rows not marked
''' deleted. It is produced only from version 1.0.190.
''' </summary>
Public Class vwListMapCode
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListMapCode", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.190") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwListMapCode] AS ")
            sql.AppendLine("select CMapCode from dbo.tblCustomer")
            sql.AppendLine("where Deleted = 0")
            sql.AppendLine("group by CMapCode")
            ' Grouping removes duplicates. An empty-string map code is kept, because only nulls
            ' are rejected.
            sql.AppendLine("having (not (CMapCode is null))")
        End If
        Return sql.ToString()
    End Function

End Class
