''' <summary>
''' Defines a view of distinct state names drawn from both the CBState and CSState columns of
''' non-deleted tblCustomer rows. It is produced only when the version is at least 1.0.190.
''' </summary>
Public Class vwListState
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListState", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.190") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwListState] AS ")
            sql.AppendLine("select top 100 percent CBState as StateName from dbo.tblCustomer")
            sql.AppendLine("where CBState is not null and Deleted = 0")
            ' UNION removes duplicates, so a state used in both columns, or by many customers,
            ' appears once.
            sql.AppendLine("union")
            sql.AppendLine("select top 100 percent CSState as StateName from dbo.tblCustomer")
            sql.AppendLine("where CSState is not null and Deleted = 0")
        End If
        Return sql.ToString()
    End Function

End Class
