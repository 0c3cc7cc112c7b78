''' <summary>
''' ObraVan.ServiceAgreement and its collections on the SQL Server stand-in, with the part's own
''' schema (008_ObraVan/src/Schema/ServiceAgreements.sql).
''' </summary>
Public Class ServiceAgreementTests
    <Fact>
    Public Sub NewSaveLoadDelete_KeepsTheContractWithItsJobsItemsAndEquipment()
        ' Creates a fresh database and runs the agreement schema script from the test output
        ' folder into it, so each run starts with empty contract tables.
        Dim db As New SqlDatabase(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServiceAgreements.sql")))
        ' The front end hands its connection to the part first (here through SSCopyXML).
        Dim copy As Object = CreateObject("ObraVan.SSCopyXML")
        ' The agreement object created below reaches this same database only because the
        ' connection is set here first, before NewContract or Save.
        copy.ConnectionString = db.OdbcConnectionString
        Dim customer = Guid.NewGuid().ToString(), site = Guid.NewGuid().ToString(), unit = Guid.NewGuid().ToString()

        Dim sa As Object = CreateObject("ObraVan.ServiceAgreement")
        sa.NewContract(customer)
        sa.Name = "Gold plan"
        sa.ContractAmount = 1200.5
        sa.MonthsBetweenBills = 3
        sa.InceptionDate = #2026-01-15#
        ' One child row is added per collection, so the loaded counts and Item(0) checks below
        ' show that each collection survives the save and load.
        sa.Jobs.Add(site).VisitsIncluded = 4
        sa.ItemUsages.Add("Filter").UnitsIncluded = 2
        sa.Equipment.Add(unit)
        sa.Save("tech1")
        Dim id = CStr(sa.Id)

        Dim loaded As Object = CreateObject("ObraVan.ServiceAgreement")
        loaded.LoadContract(id)
        Assert.Equal("Gold plan", CStr(loaded.Name))
        Assert.Equal(customer, CStr(loaded.CustomerId))
        Assert.Equal(1200.5, CDbl(loaded.ContractAmount))
        Assert.Equal(#2026-01-15#, CDate(loaded.InceptionDate))
        ' No end date is set before Save, yet the loaded contract reports itself perpetual.
        Assert.True(CBool(loaded.IsPerpetual))
        Assert.Equal(1, CInt(loaded.Jobs.Count))
        Assert.Equal(4, CInt(loaded.Jobs.Item(0).VisitsIncluded))
        Assert.True(CBool(loaded.Jobs.ContainsId(site)))
        Assert.Equal(2.0, CDbl(loaded.ItemUsages.Item(0).UnitsIncluded))
        Assert.Equal(unit, CStr(loaded.Equipment.Item(0).EquipmentId))
        ' The user name passed to Save is stored as the contract's CreatedBy.
        Assert.Equal("tech1", CStr(db.Execute("select CreatedBy from tblContract where Id = @p0", New Guid(id))))

        loaded.Delete()
        ' Delete has to clear the contract and every child table, and a count of zero in each
        ' shows that no orphan rows remain.
        For Each t In {"tblContract", "tblContractJob", "tblContractItemUsage", "tblContractEquipment"}
            Assert.Equal(0, CInt(db.Execute("select count(*) from " & t)))
        Next
    End Sub
End Class
