''' <summary>
''' SSCopyXML (the bulk item-list update) and SaveCListIDFile on the SQL Server stand-in.
''' </summary>
Public Class DatabaseJobsTests
    ''' <summary>
    ''' Schema of the staging table that SSCopyXML fills. Price, ListType, DiscountPercent,
    ''' GroupItemQty, GroupItemOrder, OnHand, PurchaseCost and IsActive are NOT NULL with no
    ''' default, so the copy has to supply each of them.
    ''' </summary>
    Private Const BulkTable As String = "CREATE TABLE [dbo].[tblBulkUpdateItemList]([Id] [uniqueidentifier] NOT NULL DEFAULT (newid()), [FullName] [nvarchar](255) NOT NULL, " &
        "[Desc] [nvarchar](max) NULL, [Price] [decimal](18, 7) NOT NULL, [SalesTaxCodeRef] [nvarchar](50) NULL, [ListType] [smallint] NOT NULL, [Class] nvarchar(255) NULL, " &
        "[DiscountPercent] [decimal](12, 7) NOT NULL, [GroupItem] [nvarchar](255) NULL, [GroupItemQty] [float] NOT NULL, [GroupItemOrder] [smallint] NOT NULL, " &
        "[PrintItemInGroup] [smallint] NOT NULL DEFAULT ((0)), [OnHand] [float] NOT NULL, [PurchaseCost] [decimal](18, 7) NOT NULL, [PurchaseDesc] [nvarchar](max) NULL, " &
        "[ManufacturerPartNumber] nvarchar(255) NULL, [PreferredVendor] nvarchar(255) NULL, [IsActive] [bit] NOT NULL)"

    <Fact>
    Public Sub SSCopyXML_StagesTheItemsOfTheQbXmlAndClearsThem()
        ' SqlDatabase runs the given CREATE statement first. Its ODBC form of the connection
        ' string is what the late-bound copy object takes.
        Dim db As New SqlDatabase(BulkTable)
        Dim copy As Object = CreateObject("ObraVan.SSCopyXML")
        copy.ConnectionString = db.OdbcConnectionString
        ' Two service items with different shapes: one uses SalesOrPurchase (Desc, Price), the
        ' other uses SalesAndPurchase (SalesDesc, SalesPrice, PurchaseCost).
        Dim qbxml = "<QBXML><QBXMLMsgsRs><ItemServiceQueryRs>" &
            "<ItemServiceRet><FullName>Repair:Labor</FullName><IsActive>true</IsActive><SalesOrPurchase><Desc>Hourly labor</Desc><Price>85.50</Price></SalesOrPurchase></ItemServiceRet>" &
            "<ItemServiceRet><FullName>Inspection</FullName><IsActive>false</IsActive><SalesAndPurchase><SalesDesc>Yearly</SalesDesc><SalesPrice>120</SalesPrice><PurchaseCost>-4</PurchaseCost></SalesAndPurchase></ItemServiceRet>" &
            "</ItemServiceQueryRs></QBXMLMsgsRs></QBXML>"

        ' CheckTables is True while the staging table is empty and False once items are in it.
        Assert.True(CBool(copy.CheckTables()))
        Assert.True(CBool(copy.CopyXML(qbxml, "ServiceType")))
        Assert.False(CBool(copy.CheckTables()))
        Assert.Equal(2, CInt(db.Execute("select count(*) from tblBulkUpdateItemList")))
        ' @p0 is bound to the first extra argument, here the item's full name.
        Assert.Equal(85.5D, CDec(db.Execute("select Price from tblBulkUpdateItemList where FullName = @p0", "Repair:Labor")))
        ' For the SalesAndPurchase item, the description is taken from SalesDesc.
        Assert.Equal("Yearly", CStr(db.Execute("select [Desc] from tblBulkUpdateItemList where FullName = @p0", "Inspection")))
        ' The negative PurchaseCost of -4 is stored as 0.
        Assert.Equal(0D, CDec(db.Execute("select PurchaseCost from tblBulkUpdateItemList where FullName = @p0", "Inspection")))

        ' An XML type with no map copies nothing.
        Assert.False(CBool(copy.CopyXML(qbxml, "NoSuchType")))
        ' After PerProcessTables, CheckTables is True again, so the staged rows have been cleared.
        copy.PerProcessTables()
        Assert.True(CBool(copy.CheckTables()))
    End Sub

    <Fact>
    Public Sub SSCopyXML_KeepsTheAccentsOfTheItemNames()
        Dim db As New SqlDatabase(BulkTable)
        Dim copy As Object = CreateObject("ObraVan.SSCopyXML")
        copy.ConnectionString = db.OdbcConnectionString

        Assert.True(CBool(copy.CopyXML("<QBXML><QBXMLMsgsRs><ItemServiceQueryRs><ItemServiceRet><FullName>Café</FullName><IsActive>true</IsActive>" &
            "<SalesOrPurchase><Desc>Déjà vu</Desc><Price>5</Price></SalesOrPurchase></ItemServiceRet></ItemServiceQueryRs></QBXMLMsgsRs></QBXML>", "ServiceType")))
        ' The accented name both matches and returns intact, so the text travels as Unicode from
        ' the XML to the table and back.
        Assert.Equal("Déjà vu", CStr(db.Execute("select [Desc] from tblBulkUpdateItemList where FullName = @p0", "Café")))
    End Sub

    <Fact>
    Public Sub SaveCListIDFile_SavesUnderTheImagesFolderWithoutOverwriting()
        ' A separate images folder for each run, under the temp path.
        Dim images = IO.Path.Combine(IO.Path.GetTempPath(), "ObraVanImages_" & Guid.NewGuid().ToString("N"))
        Dim db As New SqlDatabase("CREATE TABLE tblSetup (ImagesDir nvarchar(255) NULL)")
        ' SaveCListIDFile reads its base folder from tblSetup.ImagesDir.
        db.Execute("insert into tblSetup (ImagesDir) values (@p0)", images)
        Dim files As New Global.ObraVan.SaveCListIDFile

        ' The SQL database type is used with the plain SqlClient form of the connection string.
        Using data As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, db.ConnectionString())
            ' Files go to ImagesDir, then the CListID folder, then name.ext. The second save under
            ' the same name keeps the first file and is written as "photo (2).jpg", reported
            ' through FileName.
            Assert.True(files.SaveFile(data, {1, 2, 3}, "80000001-1234", "photo", "jpg"))
            Assert.True(files.SaveFile(data, {4, 5}, "80000001-1234", "photo", "jpg"))
            Assert.Equal("photo (2).jpg", files.FileName)
            Assert.Equal(New Byte() {4, 5}, IO.File.ReadAllBytes(IO.Path.Combine(images, "80000001-1234", "photo (2).jpg")))
            ' DeleteFile removes the first file by its full name with extension, leaving the
            ' numbered copy.
            files.DeleteFile(data, "80000001-1234", "photo.jpg")
            Assert.False(IO.File.Exists(IO.Path.Combine(images, "80000001-1234", "photo.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub Setup_ReadsTheBillingOptionsOfTheCompany()
        ' The statements run in order: two setup tables, then one row in each.
        Dim db As New SqlDatabase(
            "CREATE TABLE tblSetup (SQBUSorCA nvarchar(10) NULL, QBOSendCustomerMemo smallint NULL, MsgCustomerInvoice nvarchar(255) NULL, MsgCustomerEstimate nvarchar(255) NULL, " &
                "SAddress1 nvarchar(255) NULL, SAddress2 nvarchar(255) NULL, SCity nvarchar(255) NULL, SState nvarchar(50) NULL, SZip nvarchar(50) NULL)",
            "CREATE TABLE tblSetup2 (BatchInvoiceItemDescType int NULL, UseOfficeAddressOnInvoice smallint NULL)",
            "insert into tblSetup values ('ca', 1, 'Thank you', NULL, '1 Main St', NULL, 'Toronto', 'ON', 'M5V 1A1')",
            "insert into tblSetup2 values (2, 0)")
        Using data As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, db.ConnectionString())
            Dim s As New Global.ObraVan.Setup(data)
            ' 'ca' in SQBUSorCA makes IsCA True. The smallint flags read 1 as True and 0 as False.
            Assert.True(s.IsCA)
            Assert.True(s.UseCustomerMemo)
            Assert.Equal(2, s.BatchItemDescType)
            Assert.False(s.UseOfficeAddressOnInvoice)
            Assert.Equal("Thank you", s.MsgCustomerInvoice)
            ' A NULL message column comes back as Nothing, not as an empty string.
            Assert.Null(s.MsgCustomerEstimate)
            Assert.Equal("Toronto", s.SCity)
        End Using
    End Sub

    <Fact>
    Public Sub TmpCustomerSync_CreatesItsStagingTableAndDropsItWhenDone()
        ' With no statements given, the database starts empty; its connection is handed to
        ' tmpCustomerSync.
        Dim db As New SqlDatabase()
        Using cn As New Data.SqlClient.SqlConnection(db.ConnectionString())
            cn.Open()
            Dim name As String
            ' The constructor creates the staging table on the open connection and exposes its
            ' name through TableName; leaving the Using block drops it.
            Using t As New Global.ObraVan.tmpCustomerSync(cn)
                name = t.TableName
                db.Execute("insert into " & name & " (CListID, CName) values ('80000001-1', 'Acme')")
                ' COpenBalance is left out of the insert yet reads back as 0, so the staging table
                ' supplies that value.
                Assert.Equal(0, CInt(db.Execute("select COpenBalance from " & name)))
            End Using
            ' Once the Using block ends, sys.objects no longer lists the table, and the lookup
            ' returns Nothing.
            Assert.Null(db.Execute("select name from sys.objects where name = @p0", name))
        End Using
    End Sub
End Class
