' Generates the T-SQL for a stored procedure that gathers what a zero-balance test invoice needs.
' It returns a customer ListID and name, which are the given customer's own or a substitute, along
' with a tax ref id, address fields, a class ref id and one item ListId. Create_Table_Sql builds
' the script only at or above the version gate, and calls Drop_Object first; below the gate it
' returns an empty string. The procedure returns two result sets in order, customer data first and
' item data second, so a caller must read both.
Imports System.Text
Public Class uspASTInvoice
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As UpgradeDatabase.Database)
        MyBase.New("uspASTInvoice", pSource, pTarget)
        IsProc = True
    End Sub
    ''' <summary>
    ''' pCheckVerision must parse as a System.Version or the constructor throws. The comparison is
    ''' numeric per component, so "1.0.1000" passes the 1.0.206 gate while "1.0.205" yields an empty
    ''' script.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSql As New StringBuilder()
        If New Version(pCheckVerision) >= New Version("1.0.206") Then
            Drop_Object()
            pSql.AppendLine("create procedure dbo.uspASTInvoice (@custId uniqueidentifier) as")

            pSql.AppendLine("--Retrieves data for a zero-balance invoice to be posted, Automatic Sales Tax tax item retrieved, then invoice deleted.")
            pSql.AppendLine("set nocount on;")
            pSql.AppendLine("declare @taxRefId nvarchar(50), @classRefId nvarchar(50), @altCListId nvarchar(50), @altCName nvarchar(255);")
            pSql.AppendLine("declare @useAlt tinyint, @pfq smallint, @noJob smallint, @rtype tinyint, @parentId uniqueidentifier;")
            pSql.AppendLine("")
            pSql.AppendLine("--If this @custId references a Prospect, or if it references a job and QBDoNotSendJob setting is on, or if its PendingForQB <> 0, we must use an alternate customer to post the test invoice to QuickBooks.")
            ' The join to tblSetup2 has no condition, so the customer row is paired with whichever
            ' setup row top 1 picks. If @custId matches no customer, every variable stays null and
            ' neither alternate branch fires, because null comparisons are not true. In that case
            ' the customer select returns no rows.
            pSql.AppendLine("select top 1 @useAlt = 0, @rtype = c.RecordType, @parentId = c.ParentId, @pfq = PendingForQB, @noJob = s.QBDoNotSendJob from dbo.tblCustomer c, dbo.tblSetup2 s where c.CustomerId = @custId;")
            pSql.AppendLine("")
            pSql.AppendLine("if (@rtype = 2 and @noJob <> 0) or @pfq <> 0")
            pSql.AppendLine("begin")
            pSql.AppendLine("    select top 1 @useAlt = 1, @altCListId = CListID, @altCName = CName from dbo.tblCustomer where CustomerId = @parentId and RecordType < 10 and CIsActive <> 0 and Deleted = 0 and PendingForQB = 0;")
            pSql.AppendLine("    --If a qualified parent wasn't found, look for the first qualified customer like prospect/estimate.")
            pSql.AppendLine("    if @useAlt = 0 set @useAlt = 2;")
            pSql.AppendLine("end")
            pSql.AppendLine("")

            ' Candidates must have a non-blank name and ListID, and are ordered by RecordType and
            ' then CName. If none qualifies, @useAlt keeps its value. At 2, the final case yields
            ' a null ListID and name. At 0, reached through @rtype >= 10, the customer's own
            ' ListID and name are used.
            pSql.AppendLine("if @rtype >= 10 or @useAlt = 2")
            pSql.AppendLine("    select top 1 @useAlt = 1, @altCListId = CListID, @altCName = CName from dbo.tblCustomer")
            pSql.AppendLine("    where RecordType < 10 and CIsActive <> 0 and Deleted = 0 and PendingForQB = 0 and Len(LTrim(IsNull(CName, ''))) > 0 and Len(LTrim(IsNull(CListID, ''))) > 0")
            pSql.AppendLine("    order by RecordType, CName;")
            pSql.AppendLine("")
            pSql.AppendLine("--QBO now respects and applies custom tax items so we cannot use one of those to get the AST item.  Any non-custom tax ref Id will do as long as it is a valid one so API doesn't throw an error.  QBO AST is going to ignore the non-custom tax item we send and apply one of their choosing.")
            ' Prefers the highest CQboComponentTax, then the highest CItemTaxGroup. If no
            ' non-user-defined row has a ref id, TaxRefId is returned as null.
            pSql.AppendLine("select top 1 @taxRefId = CQboTaxRefId from dbo.tblSalesTax where CQboTaxRefId is not null and IsUserDefined = 0 order by CQboComponentTax desc, CItemTaxGroup desc")
            pSql.AppendLine("")
            pSql.AppendLine("--Get a class ListId if one is available.")
            pSql.AppendLine("select top 1 @classRefId = QBListID from dbo.tblQBLists where ListType = 0 and QBListID is not null and IsActive <> 0 order by QBName")
            ' Unlike the tax ref, a missing class comes back as an empty string rather than null.
            pSql.AppendLine("if @classRefId is null set @classRefId = ''")
            pSql.AppendLine("")

            pSql.AppendLine("select case @useAlt when 0 then CListID else @altCListId end CListID")
            pSql.AppendLine(", case @useAlt when 0 then CName else @altCName end CName")
            pSql.AppendLine(", @taxRefId TaxRefId")
            ' Address fields always come from @custId's own row, even when the ListID and name are
            ' substituted.
            pSql.AppendLine(", CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode")
            pSql.AppendLine("from dbo.tblCustomer where CustomerId = @custId;")
            pSql.AppendLine("")
            pSql.AppendLine("--Get one record from tblItemList for the zero balance invoice.  Some item types are preferred over others.")
            pSql.AppendLine("--In order, Other Charge (5), Service Item (0), Non-Inventory Part (2), Group (4), Inventory Part (1), Inventory Assembly (6).")
            pSql.AppendLine("--Discount (3) or Payment (7) are not usable for a single item AST test invoice.")
            pSql.AppendLine("select top 1 @classRefId ClassRefId, ListId")
            pSql.AppendLine("from dbo.tblItemList where ListType not in (3, 7) and ListId is not null")
            ' The case maps the preferred ListTypes to ranks 0 to 4 and any other allowed type to
            ' 5, and OnHand desc breaks ties. For example, with a Service Item (rank 1) and an
            ' Other Charge (rank 0) both present, the Other Charge row wins.
            pSql.AppendLine("order by case ListType when 5 then 0 when 0 then 1 when 2 then 2 when 4 then 3 when 1 then 4 else 5 end asc, OnHand desc;")

        End If
        Return pSql.ToString()
    End Function
End Class
