''' <summary>
''' Defines a view of the distinct, non-null CLocation values across non-deleted tblCustomer rows.
''' It is built only when the version is at least 1.0.190.
''' </summary>
Public Class vwListLocation
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListLocation", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.190") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwListLocation] AS ")
            sql.AppendLine("select CLocation from dbo.tblCustomer")
            sql.AppendLine("where Deleted = 0")
            sql.AppendLine("group by CLocation")
            ' Only null is excluded, so an empty-string location still appears as one entry.
            sql.AppendLine("having (not (CLocation is null))")
        End If
        Return sql.ToString()
    End Function

End Class
