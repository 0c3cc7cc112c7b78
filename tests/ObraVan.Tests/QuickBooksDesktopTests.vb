''' <summary>
''' QuickBooks Desktop jobs of QBFunctions against the QBFC stand-in (stubs/QBFC16, company file in
''' QB_COMPANY_FILE) and the SQL Server stand-in.
''' </summary>
<Collection("QuickBooks")>
Public Class QuickBooksDesktopTests

    ''' <summary>
    ''' Only the customer columns the synchronisation and ship-to jobs read or write are created;
    ''' RecordType, PendingForQB and Deleted have defaults, so the inserts below can leave them out.
    ''' </summary>
    Private Const CustomerTable As String = "CREATE TABLE tblCustomer (CustomerId uniqueidentifier NOT NULL PRIMARY KEY, CListID nvarchar(50) NULL, " &
        "CFullName nvarchar(255) NULL, CName nvarchar(255) NULL, CEditSequence nvarchar(50) NULL, COpenBalance decimal(18, 2) NULL, ParentId uniqueidentifier NULL, " &
        "RecordType tinyint NOT NULL DEFAULT 0, PendingForQB smallint NOT NULL DEFAULT 0, CSShipToAddressName nvarchar(41) NULL, CSAddr1 nvarchar(41) NULL, CSAddr2 nvarchar(41) NULL, CSAddr3 nvarchar(41) NULL, " &
        "CSAddr4 nvarchar(41) NULL, CSCity nvarchar(31) NULL, CSState nvarchar(21) NULL, CSPostalCode nvarchar(13) NULL, CSCountry nvarchar(31) NULL, Deleted smallint NOT NULL DEFAULT 0)"

    ''' <summary>
    ''' A fresh company file per test instance in the temp folder, so changes one test makes to the
    ''' file never reach another.
    ''' </summary>
    Private ReadOnly mCompanyFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "qbcompany_" & Guid.NewGuid().ToString("N") & ".qbxml")
    ''' <summary>
    ''' Each instance gets its own database holding the three tables; USysInfo and tblSetup2 each
    ''' get one row in the constructor.
    ''' </summary>
    Private ReadOnly mDb As New SqlDatabase(CustomerTable, "CREATE TABLE USysInfo (qb_mode smallint NOT NULL)",
                                            "CREATE TABLE tblSetup2 (LastSyncAllCustomersFromModifiedDate datetime NULL)")
    Private ReadOnly mAcme As Guid = Guid.NewGuid()

    Public Sub New()
        ' The company file holds a parent customer with edit sequence 100, balance 125.50 and one
        ' default ship-to named Main, a job under it with edit sequence 7, and two active service
        ' items priced 85.50 and 120.
        IO.File.WriteAllText(mCompanyFile,
            "<?xml version=""1.0""?><QBXML><QBXMLMsgsRs><CustomerQueryRs>" &
            "<CustomerRet><ListID>80000001-1</ListID><EditSequence>100</EditSequence><Name>Acme</Name><FullName>Acme</FullName><IsActive>true</IsActive>" &
            "<ShipAddress><Addr1>1 Main St</Addr1><City>Springfield</City></ShipAddress><TotalBalance>125.50</TotalBalance>" &
            "<ShipToAddress><Name>Main</Name><Addr1>1 Main St</Addr1><City>Springfield</City><DefaultShipTo>true</DefaultShipTo></ShipToAddress></CustomerRet>" &
            "<CustomerRet><ListID>80000002-1</ListID><EditSequence>7</EditSequence><Name>Job 1</Name><FullName>Acme:Job 1</FullName><IsActive>true</IsActive>" &
            "<ParentRef><ListID>80000001-1</ListID><FullName>Acme</FullName></ParentRef><TotalBalance>0</TotalBalance></CustomerRet>" &
            "</CustomerQueryRs><ItemServiceQueryRs>" &
            "<ItemServiceRet><FullName>Repair:Labor</FullName><IsActive>true</IsActive><SalesOrPurchase><Desc>Hourly labor</Desc><Price>85.50</Price></SalesOrPurchase></ItemServiceRet>" &
            "<ItemServiceRet><FullName>Inspection</FullName><IsActive>true</IsActive><SalesOrPurchase><Desc>Yearly</Desc><Price>120</Price></SalesOrPurchase></ItemServiceRet>" &
            "</ItemServiceQueryRs></QBXMLMsgsRs></QBXML>")
        ' The variable is process-wide and tells the QBFC library which file to use; the
        ' Collection attribute keeps these tests from running alongside the online tests, which
        ' also set shared process state.
        Environment.SetEnvironmentVariable("QB_COMPANY_FILE", mCompanyFile)
        ' qb_mode 0 selects the desktop path; the online tests store 1.
        mDb.Execute("insert USysInfo (qb_mode) values (0); insert tblSetup2 (LastSyncAllCustomersFromModifiedDate) values (NULL)")
        ' The local row differs from the company file on purpose: edit sequence 1 and balance 0,
        ' which synchronisation must overwrite, and a local ship address that the ship-to tests
        ' send to the company.
        mDb.Execute("insert tblCustomer (CustomerId, CListID, CFullName, CName, CEditSequence, COpenBalance, CSAddr1, CSCity, CSState) values (@p0, '80000001-1', 'Acme', 'Acme', '1', 0, '9 Oak Ave', 'Salem', 'OR')", mAcme)
        ' The job's local name is short, so the sync test can see it replaced by the company's
        ' full name.
        mDb.Execute("insert tblCustomer (CustomerId, CListID, CFullName, CName, CEditSequence, COpenBalance) values (@p0, '80000002-1', 'Job', 'Job', '1', 0)", Guid.NewGuid())
        ' A shared property that the created objects read, so it is set only once the database is
        ' filled.
        Global.ObraVan.My.MyExtensions.ConnectionString = mDb.OdbcConnectionString
    End Sub

    Private Function CompanyShipTos() As List(Of XElement)
        ' Reads the parent customer's ship-to addresses back from the company file, as the library
        ' leaves it after a call.
        Return XDocument.Load(mCompanyFile).Descendants("CustomerRet").First(Function(c) c.Element("ListID").Value = "80000001-1").Elements("ShipToAddress").ToList()
    End Function

    <Fact>
    Public Sub SyncAllCustomers_ReadsTheCompanyFileIntoTblCustomer()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' The two False arguments run a plain synchronisation; its results are read back from
        ' tblCustomer.
        qbf.SyncAllCustomers(False, False)

        Assert.Equal("100", CStr(mDb.Execute("select CEditSequence from tblCustomer where CListID = '80000001-1'")))
        Assert.Equal(125.5D, CDec(mDb.Execute("select COpenBalance from tblCustomer where CListID = '80000001-1'")))
        Assert.Equal("Acme:Job 1", CStr(mDb.Execute("select CFullName from tblCustomer where CListID = '80000002-1'")))
        ' The job is put under its parent.
        Assert.Equal(mAcme, CType(mDb.Execute("select ParentId from tblCustomer where CListID = '80000002-1'"), Guid))
    End Sub

    <Fact>
    Public Sub XmlCustomer_ReadsTheSalesTaxCountryByName()
        Dim doc As New Xml.XmlDocument
        ' A minimal customer element naming its sales tax country in text, as the company file
        ' writes it.
        doc.LoadXml("<CustomerRet><ListID>80000003-1</ListID><SalesTaxCountry>Canada</SalesTaxCountry></CustomerRet>")
        Dim country = New Global.ObraVan.ObraVan.QuickBooks.XmlCustomer(doc.DocumentElement).SalesTaxCountry

        ' The value must be set and must map the text Canada to the matching QBFC enumeration
        ' member.
        Assert.True(country.IsSet())
        Assert.Equal(Interop.QBFC16.ENSalesTaxCountry.stcCanada, country.GetValue())
    End Sub

    <Fact>
    Public Sub SyncAllCustomers_KeepsAnAmpersandInTheName()
        ' String.Replace changes every occurrence, so both the customer's own FullName and the
        ' job's ParentRef name take the escaped form and still match each other; the file then
        ' holds &amp;, which must be read back as a single ampersand.
        IO.File.WriteAllText(mCompanyFile, IO.File.ReadAllText(mCompanyFile).Replace("<FullName>Acme</FullName>", "<FullName>Acme &amp; Sons</FullName>"))
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        qbf.SyncAllCustomers(False, False)

        Assert.Equal("Acme & Sons", CStr(mDb.Execute("select CFullName from tblCustomer where CListID = '80000001-1'")))
    End Sub

    <Fact>
    Public Sub SyncAllCustomers_ReadsTheBalanceUnderACommaDecimalCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE the comma is the decimal separator, so reading the file's 125.50 with the
        ' current culture would not give 125.5; the test checks that the balance is read the same
        ' way under any culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
            qbf.SyncAllCustomers(False, False)
        Finally
            ' Restored in Finally so the culture change cannot leak into later tests on the same
            ' thread.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        Assert.Equal(125.5D, CDec(mDb.Execute("select COpenBalance from tblCustomer where CListID = '80000001-1'")))
    End Sub

    <Fact>
    Public Sub GetServiceItems_CopiesTheCompanyFilesItemsToTheBulkUpdateList()
        ' This table has no ListId column, the layout the desktop import writes to.
        mDb.Execute("CREATE TABLE [dbo].[tblBulkUpdateItemList]([Id] [uniqueidentifier] NOT NULL DEFAULT (newid()), [FullName] [nvarchar](255) NOT NULL, " &
            "[Desc] [nvarchar](max) NULL, [Price] [decimal](18, 7) NOT NULL, [SalesTaxCodeRef] [nvarchar](50) NULL, [ListType] [smallint] NOT NULL, [Class] nvarchar(255) NULL, " &
            "[DiscountPercent] [decimal](12, 7) NOT NULL, [GroupItem] [nvarchar](255) NULL, [GroupItemQty] [float] NOT NULL, [GroupItemOrder] [smallint] NOT NULL, " &
            "[PrintItemInGroup] [smallint] NOT NULL DEFAULT ((0)), [OnHand] [float] NOT NULL, [PurchaseCost] [decimal](18, 7) NOT NULL, [PurchaseDesc] [nvarchar](max) NULL, " &
            "[ManufacturerPartNumber] nvarchar(255) NULL, [PreferredVendor] nvarchar(255) NULL, [IsActive] [bit] NOT NULL)")
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")

        ' The second argument is 0 here, where the online test passes a form's window handle.
        Assert.True(CBool(qbf.GetServiceItems(mDb.OdbcConnectionString, 0)))

        ' Both active service items are copied, and the price keeps its decimals: 85.50 reads as
        ' 85.5.
        Assert.Equal(2, CInt(mDb.Execute("select count(*) from tblBulkUpdateItemList")))
        Assert.Equal(85.5D, CDec(mDb.Execute("select Price from tblBulkUpdateItemList where FullName = 'Repair:Labor'")))
    End Sub

    <Fact>
    Public Sub ManageShipToAddresses_MakesTheLocalAddressTheNewDefaultShipTo()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim editSequence As String = Nothing

        ' False asks for the default ship-to only; the edit sequence comes back through the ByRef
        ' argument.
        Assert.True(CBool(qbf.ManageShipToAddresses(mAcme.ToString, False, editSequence, False)))

        Dim shipTos = CompanyShipTos()
        ' The address that was the default before is kept, but is no longer marked as the default.
        Assert.Equal("false", shipTos.First(Function(s) s.Element("Name").Value = "Main").Element("DefaultShipTo").Value)
        ' Single also proves there is exactly one default ship-to after the call.
        Dim created = shipTos.Single(Function(s) s.Element("DefaultShipTo").Value = "true")
        Assert.Equal("9 Oak Ave", created.Element("Addr1").Value)
        ' The name given to the created ship-to is written back to the local customer row.
        Assert.Equal(created.Element("Name").Value, CStr(mDb.Execute("select CSShipToAddressName from tblCustomer where CustomerId = @p0", mAcme)))
        ' Two modifications, each one step on from the edit sequence it was sent with.
        Assert.Equal("102", editSequence)
    End Sub

    <Fact>
    Public Sub ManageShipToAddresses_ModifyAllNeedsAShipToName()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' True asks to modify all ship-to addresses, which needs the customer's ship-to name; the
        ' local row has none, so the call throws.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() qbf.ManageShipToAddresses(mAcme.ToString, True, Nothing, False))
        Assert.Contains("Missing Ship To Address Name", ex.Message)
    End Sub

    <Fact>
    Public Sub ShipToAddressNameCount_SavesTheDefaultShipToName()
        ' The function as 004_UpgradeDatabase (fnChildCustomerIds) creates it.
        mDb.Execute("CREATE function [dbo].[fnChildCustomerIds] (@custId uniqueidentifier) RETURNS @ret TABLE (CustomerId uniqueidentifier) as begin " &
            "WITH Children (CustomerId, IsChild) AS (SELECT CustomerId, 0 FROM dbo.tblCustomer WHERE CustomerId = @custId UNION ALL " &
            "SELECT p.CustomerId, 1 FROM dbo.tblCustomer p JOIN Children c ON p.ParentId = c.CustomerId) INSERT INTO @ret select CustomerId from Children where IsChild = 1 RETURN end")
        ' The job is a child of the parent customer with RecordType 2 and already carries the
        ' ship-to name Main.
        Dim job As Guid = Guid.NewGuid()
        mDb.Execute("insert tblCustomer (CustomerId, CListID, CName, ParentId, RecordType, CSShipToAddressName) values (@p0, '80000003-1', 'Shed', @p1, 2, 'Main')", job, mAcme)
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' Acme and its job now share the name.
        Assert.Equal(2, CInt(qbf.ShipToAddressNameCount(mAcme.ToString)))
        ' Counting also saved the parent's default ship-to name, Main from the company file, on
        ' its local row.
        Assert.Equal("Main", CStr(mDb.Execute("select CSShipToAddressName from tblCustomer where CustomerId = @p0", mAcme)))
    End Sub

    <Fact>
    Public Sub UpdateShipTo_RaisesShipToCompleteWhenQuickBooksTakesTheAddress()
        ' Created with New instead of by ProgID, because AddHandler needs the typed events.
        Dim qbf As New Global.ObraVan.ObraVan.QBFunctions
        ' Either handler sets the event, so the wait ends on success and failure alike; failed
        ' stays Nothing only when no error was raised.
        Dim done As New Threading.ManualResetEventSlim
        Dim completed As String = Nothing, failed As String = Nothing
        AddHandler qbf.ShipToComplete, Sub(id)
                                           completed = id
                                           done.Set()
                                       End Sub
        AddHandler qbf.QBFError, Sub(id, msg)
                                     failed = msg
                                     done.Set()
                                 End Sub

        ' The call returns before the work is done; its result arrives through one of the two
        ' events, carrying the request id passed here.
        qbf.UnusedExampleModifyShipToAsync("req-1", mAcme.ToString)

        ' Waits at most 20 seconds; a False return means neither event was raised in time.
        Assert.True(done.Wait(20000))
        Assert.Null(failed)
        Assert.Equal("req-1", completed)
        ' The local address has been written over the customer's ShipAddress in the company file.
        Assert.Equal("9 Oak Ave", XDocument.Load(mCompanyFile).Descendants("CustomerRet").First().Element("ShipAddress").Element("Addr1").Value)
    End Sub
End Class
