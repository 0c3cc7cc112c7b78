' Builds the SQL Server script for the licensed product table. It has a sequential GUID key and
' only nullable license columns, with no row version, indexes or foreign keys. Create_Table_Sql
' calls Drop_Object first and then returns the statements.
Imports System.Text

Public Class tblLicensedProduct
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblLicensedProduct", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblLicensedProduct(")
        ' newsequentialid() is valid only in a DEFAULT, and its rising values keep inserts into
        ' the clustered key in order.
        sb.AppendLine("Id uniqueidentifier not null constraint DF_tblLicensedProduct_Id default (newsequentialid()),")
        sb.AppendLine("LicensedProduct nvarchar(255) null,")
        sb.AppendLine("ProductDescription nvarchar(max) null,")
        sb.AppendLine("LicenseCount int null,")
        sb.AppendLine("LicenseExpiry datetime null,")
        ' Every column except Id is nullable, so a row can be inserted with nothing but its
        ' generated Id.
        sb.AppendLine("LicenseIsActive smallint null,")
        sb.AppendLine("LicenseStatus nvarchar(255) null,")
        sb.AppendLine("CONSTRAINT PK_tblLicensedProduct PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class
