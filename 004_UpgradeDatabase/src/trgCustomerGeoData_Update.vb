''' <summary>
''' Builds the script for an AFTER UPDATE trigger on tblCustomer that discards stored geo data for
''' customers whose address or coordinate columns were touched.
''' </summary>
Public Class trgCustomerGeoData_Update
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("trgCustomerGeoData_Update", pSource, pTarget)
    Me.IsTrigger = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    sbSql.AppendLine("CREATE TRIGGER dbo.trgCustomerGeoData_Update")
    sbSql.AppendLine("    ON  dbo.tblCustomer")
    sbSql.AppendLine("    AFTER UPDATE")
    sbSql.AppendLine("AS BEGIN")
		sbSql.AppendLine("    set nocount on;")
    sbSql.AppendLine("")
    ' UPDATE() is true when the column appears in the SET list, even if its value did not change,
    ' and the delete covers every row of the statement.
    sbSql.AppendLine("    if (update(CSAddr2) or update(CSAddr3) or update(CSCity) or update(CSState) or update(CSPostalCode) or update(CLatitude) or update(CLongitude)) begin")
    sbSql.AppendLine("        delete from tblCustomerGeoData where CustomerId in (select CustomerId from inserted)")
    sbSql.AppendLine("    end")
		sbSql.AppendLine("")
    sbSql.AppendLine("END;")
    Return sbSql.ToString
  End Function

End Class
