' Emits the script for a procedure that builds an invoice number for a contract from a stored
' counter and the invoice date. It returns that number as a one-row result. The counter row is
' created on first use. The script, and the Drop_Object call, are produced only for version
' 1.0.168 or later; otherwise the result is an empty string.
Imports SSDBTypes
Imports System.Text
Public Class uspGenerateInvoiceNumberForContract
	Inherits UpgradeDatabase.TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspGenerateInvoiceNumberForContract", pSource, pTarget)
		Me.IsProc = True
	End Sub
	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		Dim newTable = New StringBuilder
		If New System.Version(pCheckVerision) >= New System.Version("1.0.168") Then
			Drop_Object()
			newTable.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
			newTable.AppendLine("create procedure [dbo].[uspGenerateInvoiceNumberForContract] (@ContractId uniqueidentifier, @InvoiceDate as datetime) as")
			newTable.AppendLine("begin")
			newTable.AppendLine("    set nocount on;")
			newTable.AppendLine("")
			newTable.AppendLine("    declare @i int")
			' If no counter row exists for the contract, @i stays NULL.
			newTable.AppendLine("    select @i = InvoiceNum from USysInvoiceNumber where CustomerId = @ContractId;")
			newTable.AppendLine("")
			newTable.AppendLine("    if (@i is null) begin")
			' Only CustomerId is supplied, so InvoiceNum takes whatever value the table assigns to
			' it, and the row is read back. If that value is still NULL, the block below is
			' skipped and no result set is returned.
			newTable.AppendLine("        insert into dbo.USysInvoiceNumber (CustomerId) values (@ContractId);")
			newTable.AppendLine("        select @i = InvoiceNum from USysInvoiceNumber where CustomerId = @ContractId;")
			newTable.AppendLine("    end")
			newTable.AppendLine("")
			newTable.AppendLine("    if (@i is not null) begin")
			newTable.AppendLine("")
			newTable.AppendLine("        -- convert to string")
			newTable.AppendLine("        declare @invoicenum nvarchar(50)")
			' Only the last five digits are kept, with no padding. For example, 123456 becomes
			' "23456" and 42 stays "42".
			newTable.AppendLine("        set @invoicenum = right(cast(@i as nvarchar(50)), 5)")
			newTable.AppendLine("")
			newTable.AppendLine("        -- format the date")
			' Month, day and two-digit year are each zero-padded to two characters. Counter 42
			' with month 3, day 7 and a year ending in 24 gives "42030724".
			newTable.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(month(@InvoiceDate) as nvarchar(2)), 2)")
			newTable.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(day(@InvoiceDate) as nvarchar(2)), 2)")
			newTable.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(year(@InvoiceDate) as nvarchar(4)), 2)")
			newTable.AppendLine("")
			newTable.AppendLine("        -- update tblCustomer")
			' The number is returned as a result-set column named InvoiceNum. This procedure reads
			' the counter but never changes it.
			newTable.AppendLine("        select @invoicenum as InvoiceNum")
			newTable.AppendLine("")
			newTable.AppendLine("    end")
			newTable.AppendLine("")
			newTable.AppendLine("end")
		End If
		Return newTable.ToString
	End Function
End Class
