''' <summary>
''' Generates the create script for a stored procedure that lists which required fields are missing
''' on one customer or job record. The required-field switches come from tblSetupRequired and the
''' UDF switches from tblSetupUDF. A field that is not required is given the placeholder 'a', so
''' only required fields can be null. The procedure then inserts one row per null value into a table
''' variable and returns that table. Create_Table_Sql builds this text only for versions 1.0.201 and
''' later; otherwise it returns an empty string.
''' </summary>
Public Class uspCheckRequiredFields
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCheckRequiredFields", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim createSQL As New System.Text.StringBuilder
        ' Versions are compared part by part as numbers, so "1.0.200" yields an empty string and
        ' "1.0.201" builds the script.
        If New Version(pCheckVerision) >= New Version("1.0.201") Then
            Drop_Object()

            createSQL.AppendLine("CREATE PROCEDURE [dbo].[uspCheckRequiredFields] (@customerid uniqueidentifier)")
            createSQL.AppendLine("AS BEGIN")
            createSQL.AppendLine("    SET NOCOUNT ON;")
            createSQL.AppendLine("")
            ' This table variable collects one (RecordType, FieldName) row per missing field and
            ' becomes the result set.
            createSQL.AppendLine("    declare @tbl table (RecordType smallint, FieldName nvarchar(255));")
            createSQL.AppendLine("")
            createSQL.AppendLine("    declare @recordtype smallint")
            createSQL.AppendLine("    declare @class nvarchar(255)")
            createSQL.AppendLine("    declare @account nvarchar(255)")
            createSQL.AppendLine("    declare @type nvarchar(255)")
            createSQL.AppendLine("    declare @terms nvarchar(255)")
            createSQL.AppendLine("    declare @salesrep nvarchar(255)")
            createSQL.AppendLine("    declare @salestaxcode nvarchar(255)")
            createSQL.AppendLine("    declare @salestaxitem nvarchar(255)")
            createSQL.AppendLine("    declare @marketing nvarchar(255)")
            createSQL.AppendLine("    declare @jobtype nvarchar(255)")
            createSQL.AppendLine("    declare @jobdesc nvarchar(255)")
            createSQL.AppendLine("    declare @jobinvoice nvarchar(255)")
            createSQL.AppendLine("    declare @email nvarchar(255)")
            createSQL.AppendLine("    declare @semail nvarchar(255)")
            createSQL.AppendLine("    declare @udf1 nvarchar(255)")
            createSQL.AppendLine("    declare @udf2 nvarchar(255)")
            createSQL.AppendLine("    declare @udf3 nvarchar(255)")
            createSQL.AppendLine("    declare @udf4 nvarchar(255)")
            createSQL.AppendLine("    declare @udf5 nvarchar(255)")
            createSQL.AppendLine("    declare @udf6 nvarchar(255)")
            createSQL.AppendLine("    declare @udf7 nvarchar(255)")
            createSQL.AppendLine("    declare @udf8 nvarchar(255)")
            createSQL.AppendLine("    declare @udf9 nvarchar(255)")
            createSQL.AppendLine("    declare @udf10 nvarchar(255)")
            createSQL.AppendLine("    declare @udf11 nvarchar(255)")
            createSQL.AppendLine("    declare @udf12 nvarchar(255)")
            createSQL.AppendLine("")
            createSQL.AppendLine("    declare @requdf1 smallint")
            createSQL.AppendLine("    declare @requdf2 smallint")
            createSQL.AppendLine("    declare @requdf3 smallint")
            createSQL.AppendLine("    declare @requdf4 smallint")
            createSQL.AppendLine("    declare @requdf5 smallint")
            createSQL.AppendLine("    declare @requdf6 smallint")
            createSQL.AppendLine("    declare @requdf7 smallint")
            createSQL.AppendLine("    declare @requdf8 smallint")
            createSQL.AppendLine("    declare @requdf9 smallint")
            createSQL.AppendLine("    declare @requdf10 smallint")
            createSQL.AppendLine("    declare @requdf11 smallint")
            createSQL.AppendLine("    declare @requdf12 smallint")
            createSQL.AppendLine("")
            createSQL.AppendLine("    select")
            ' The UDF requirement set is chosen by record type: 0 or 1 uses the ReqC flags, 10 or
            ' 11 uses the ReqP flags, and any other type, such as 2 or 12, uses the ReqJ flags.
            createSQL.AppendLine("        @requdf1 = case when c.RecordType in (0, 1) then u.ReqCUDF1 when c.RecordType in (10, 11) then u.ReqPUDF1 else u.ReqJUDF1 end,")
            createSQL.AppendLine("        @requdf2 = case when c.RecordType in (0, 1) then u.ReqCUDF2 when c.RecordType in (10, 11) then u.ReqPUDF2 else u.ReqJUDF2 end,")
            createSQL.AppendLine("        @requdf3 = case when c.RecordType in (0, 1) then u.ReqCUDF3 when c.RecordType in (10, 11) then u.ReqPUDF3 else u.ReqJUDF3 end,")
            createSQL.AppendLine("        @requdf4 = case when c.RecordType in (0, 1) then u.ReqCUDF4 when c.RecordType in (10, 11) then u.ReqPUDF4 else u.ReqJUDF4 end,")
            createSQL.AppendLine("        @requdf5 = case when c.RecordType in (0, 1) then u.ReqCUDF5 when c.RecordType in (10, 11) then u.ReqPUDF5 else u.ReqJUDF5 end,")
            createSQL.AppendLine("        @requdf6 = case when c.RecordType in (0, 1) then u.ReqCUDF6 when c.RecordType in (10, 11) then u.ReqPUDF6 else u.ReqJUDF6 end,")
            createSQL.AppendLine("        @requdf7 = case when c.RecordType in (0, 1) then u.ReqCUDF7 when c.RecordType in (10, 11) then u.ReqPUDF7 else u.ReqJUDF7 end,")
            createSQL.AppendLine("        @requdf8 = case when c.RecordType in (0, 1) then u.ReqCUDF8 when c.RecordType in (10, 11) then u.ReqPUDF8 else u.ReqJUDF8 end,")
            createSQL.AppendLine("        @requdf9 = case when c.RecordType in (0, 1) then u.ReqCUDF9 when c.RecordType in (10, 11) then u.ReqPUDF9 else u.ReqJUDF9 end,")
            createSQL.AppendLine("        @requdf10 = case when c.RecordType in (0, 1) then u.ReqCUDF10 when c.RecordType in (10, 11) then u.ReqPUDF10 else u.ReqJUDF10 end,")
            createSQL.AppendLine("        @requdf11 = case when c.RecordType in (0, 1) then u.ReqCUDF11 when c.RecordType in (10, 11) then u.ReqPUDF11 else u.ReqJUDF11 end,")
            createSQL.AppendLine("        @requdf12 = case when c.RecordType in (0, 1) then u.ReqCUDF12 when c.RecordType in (10, 11) then u.ReqPUDF12 else u.ReqJUDF12 end")
            ' tblSetupUDF is cross-joined without a condition, so its flags apply to whichever
            ' customer is passed. If the customer id is not found, every @requdf stays null.
            createSQL.AppendLine("    from tblCustomer c, tblSetupUDF u")
            createSQL.AppendLine("    where c.CustomerId = @customerid")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- If a field isn't required, insert a value into the variable to indicate it's not needed, else use the field value to determine if it's needed or not.")
            createSQL.AppendLine("    select ")
            createSQL.AppendLine("        @recordtype = c.RecordType, ")
            ' 'a' is a non-null placeholder that keeps a non-required field out of the report.
            ' With ReqCClass = 0 nothing is reported; with ReqCClass nonzero and CClass null,
            ' 'CClass' is reported. An empty string is not null, so it counts as filled.
            createSQL.AppendLine("        @class = case r.ReqCClass when 0 then 'a' else c.CClass end, ")
            createSQL.AppendLine("        @account = case r.ReqCARAccount when 0 then 'a' else c.CARAccount end, ")
            createSQL.AppendLine("        @type = case r.ReqCTypeRef when 0 then 'a' else c.CTypeRef end, ")
            createSQL.AppendLine("        @terms = case r.ReqCTermsRef when 0 then 'a' else c.CTermsRef end, ")
            createSQL.AppendLine("        @salesrep = case r.ReqCSalesRepRef when 0 then 'a' else c.CSalesRepRef end, ")
            createSQL.AppendLine("        -- JAN 28 2025 / KT: When using Canada QBO, ensure SalesTaxCode isn't required since that ")
            createSQL.AppendLine("        -- field is hidden in the UI and cannot be filled in. ")
            createSQL.AppendLine("        @salestaxcode = case ")
            ' When tblSetup reports 'CA' and USysInfo.qb_mode is 1, the sales tax code is never
            ' reported. Each subquery must return at most one row, or the statement raises an
            ' error.
            createSQL.AppendLine("            when (select SQBUSorCA from tblSetup) = 'CA' and (select qb_mode from USysInfo) = 1 then 'a' ")
            createSQL.AppendLine("            else case r.ReqCSalesTaxRef when 0 then 'a' else c.CSalesTaxCodeRef end ")
            createSQL.AppendLine("        end, ")
            ' Both the sales tax code and the item sales tax are governed by the same
            ' ReqCSalesTaxRef switch.
            createSQL.AppendLine("        @salestaxitem = case r.ReqCSalesTaxRef when 0 then 'a' else c.CItemSalesTaxRef end, ")
            ' The cast keeps both CASE branches as text, so 'a' is never converted to the
            ' MarketingId column's type.
            createSQL.AppendLine("        @marketing = case r.ReqCMktgCampaign when 0 then 'a' else cast(c.MarketingId as nvarchar(255)) end,")
            ' These job checks apply only when the switch is exactly -1 and the record type is 2
            ' or 12. Any other switch value, including 1, yields 'a', and the field is not
            ' reported.
            createSQL.AppendLine("        @jobtype = case when r.ReqCJobTypeRef = -1 and c.RecordType in (2,12) then c.CJobTypeRef else 'a' end,")
            createSQL.AppendLine("        @jobdesc = case when r.ReqCJobDesc = -1 and c.RecordType in (2,12) then c.CJobDesc else 'a' end,")
            ' The invoice check applies only to record type 2, not 12.
            createSQL.AppendLine("        @jobinvoice = case when r.ReqCJobInvoice = -1 and c.RecordType in (2) then c.CJobInvoice else 'a' end,")
            createSQL.AppendLine("        @email = case r.ReqCEMail when 0 then 'a' else c.CEMail end, ")
            createSQL.AppendLine("        @semail = case r.ReqCSEMail when 0 then 'a' else c.CSEMail end, ")
            ' A null @requdf does not match "when 0" and falls to the else branch, so it behaves
            ' as required. Types 2 and 12 read the JUDF columns and every other type reads CUDF.
            ' For example, type 10 with ReqPUDF3 = -1 and CUDF3 null reports 'CUDF3'.
            createSQL.AppendLine("        @udf1 = case @requdf1 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF1 else c.CUDF1 end) end,")
            createSQL.AppendLine("        @udf2 = case @requdf2 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF2 else c.CUDF2 end) end,")
            createSQL.AppendLine("        @udf3 = case @requdf3 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF3 else c.CUDF3 end) end,")
            createSQL.AppendLine("        @udf4 = case @requdf4 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF4 else c.CUDF4 end) end,")
            createSQL.AppendLine("        @udf5 = case @requdf5 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF5 else c.CUDF5 end) end,")
            createSQL.AppendLine("        @udf6 = case @requdf6 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF6 else c.CUDF6 end) end,")
            createSQL.AppendLine("        @udf7 = case @requdf7 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF7 else c.CUDF7 end) end,")
            createSQL.AppendLine("        @udf8 = case @requdf8 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF8 else c.CUDF8 end) end,")
            createSQL.AppendLine("        @udf9 = case @requdf9 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF9 else c.CUDF9 end) end,")
            createSQL.AppendLine("        @udf10 = case @requdf10 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF10 else c.CUDF10 end) end,")
            createSQL.AppendLine("        @udf11 = case @requdf11 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF11 else c.CUDF11 end) end,")
            createSQL.AppendLine("        @udf12 = case @requdf12 when 0 then 'a' else (case when c.RecordType in (2,12) then c.JUDF12 else c.CUDF12 end) end")
            ' If no customer or no tblSetupRequired row matches, this select assigns nothing, and
            ' all variables stay null. Every field is then reported with a null RecordType and the
            ' CUDF prefix.
            createSQL.AppendLine("    from tblCustomer c, tblSetupRequired r, tblSetupUDF u")
            createSQL.AppendLine("    where c.CustomerId = @customerid")
            createSQL.AppendLine("")
            ' Each check is independent, so a record missing several fields yields several rows.
            createSQL.AppendLine("    if (@class is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CClass')")
            createSQL.AppendLine("    if (@account is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CARAccount')")
            createSQL.AppendLine("    if (@type is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CTypeRef')")
            createSQL.AppendLine("    if (@terms is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CTermsRef')")
            createSQL.AppendLine("    if (@salesrep is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CSalesRepRef')")
            createSQL.AppendLine("    if (@salestaxcode is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CSalesTaxCodeRef')")
            createSQL.AppendLine("    if (@salestaxitem is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CItemSalesTaxRef')")
            createSQL.AppendLine("    if (@marketing is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'MarketingId')")
            createSQL.AppendLine("    if (@jobtype is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CJobTypeRef')")
            createSQL.AppendLine("    if (@jobdesc is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CJobDesc')")
            createSQL.AppendLine("    if (@jobinvoice is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CJobInvoice')")
            createSQL.AppendLine("    if (@email is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CEMail')")
            createSQL.AppendLine("    if (@semail is null) insert into @tbl (RecordType, FieldName) values (@recordtype, 'CSEMail')")
            createSQL.AppendLine("")
            createSQL.AppendLine("    declare @prefix nvarchar(5)")
            ' Record types 2 and 12 report job UDF names; all others, including a null record
            ' type, report customer UDF names.
            createSQL.AppendLine("    if ((@recordtype = 2) or (@recordtype = 12)) set @prefix = 'JUDF' else set @prefix = 'CUDF'")
            createSQL.AppendLine("")
            ' The concatenation is not limited by the variable's 5-character size, so 'JUDF' +
            ' '10' stores 'JUDF10'.
            createSQL.AppendLine("    if (@udf1 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '1')")
            createSQL.AppendLine("    if (@udf2 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '2')")
            createSQL.AppendLine("    if (@udf3 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '3')")
            createSQL.AppendLine("    if (@udf4 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '4')")
            createSQL.AppendLine("    if (@udf5 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '5')")
            createSQL.AppendLine("    if (@udf6 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '6')")
            createSQL.AppendLine("    if (@udf7 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '7')")
            createSQL.AppendLine("    if (@udf8 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '8')")
            createSQL.AppendLine("    if (@udf9 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '9')")
            createSQL.AppendLine("    if (@udf10 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '10')")
            createSQL.AppendLine("    if (@udf11 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '11')")
            createSQL.AppendLine("    if (@udf12 is null) insert into @tbl (RecordType, FieldName) values (@recordtype, @prefix + '12')")
            createSQL.AppendLine("")
            ' An empty result means nothing required is missing. The query has no ORDER BY, so row
            ' order is not guaranteed.
            createSQL.AppendLine("    select * from @tbl")
            createSQL.AppendLine("")
            createSQL.AppendLine("END")
        End If
        ' The returned text is empty when the version is below 1.0.201.
        Return createSQL.ToString()
    End Function
End Class
