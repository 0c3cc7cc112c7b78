''' <summary>
''' Defines a view of distinct postal codes from both the CBPostalCode and CSPostalCode columns of
''' non-deleted customers, keeping only the part before any hyphen. It is built from version
''' 1.0.190.
''' </summary>
Public Class vwListPostalCode
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListPostalCode", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.190") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwListPostalCode] AS ")
            ' SUBSTRING starting at position 0 for CHARINDEX characters returns exactly the text
            ' before the hyphen. '12345-6789' has its hyphen at 6, giving '12345'. A code with no
            ' hyphen (CHARINDEX 0) is used whole.
            sql.AppendLine("select top 100 percent (case charindex('-',CBPostalCode) when 0 then CBPostalCode else substring(CBPostalCode,0,charindex('-',CBPostalCode)) end) as PostalCode from dbo.tblCustomer")
            sql.AppendLine("where CBPostalCode is not null and Deleted = 0")
            ' UNION then merges billing and shipping codes, so '12345-6789' and '12345' collapse
            ' into one '12345' entry.
            sql.AppendLine("union")
            sql.AppendLine("select top 100 percent (case charindex('-',CSPostalCode) when 0 then CSPostalCode else substring(CSPostalCode,0,charindex('-',CSPostalCode)) end) as PostalCode from dbo.tblCustomer")
            sql.AppendLine("where CSPostalCode is not null and Deleted = 0")
        End If
        Return sql.ToString()
    End Function

End Class
