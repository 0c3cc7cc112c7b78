Imports UpgradeDatabase

''' <summary>
''' The procedures, functions and views that Create_Blank_Database puts in a new database, called
''' as the front end calls them, on one blank database with the demo data (the SQL Server stand-in).
''' </summary>
Public Class GeneratedSqlTests
    Implements IClassFixture(Of GeneratedSqlTests.BlankDb)

    ''' <summary>
    ''' IClassFixture makes xUnit build this once for the class, so every test shares one blank
    ''' database with demo data and keeps its rows apart by using its own customer names.
    ''' </summary>
    Public Class BlankDb
        Public ReadOnly Db As Database = Jobs.Blank_Database("ud_gensql", True)
    End Class

    Private ReadOnly m_Db As Database

    Public Sub New(blank As BlankDb)
        m_Db = blank.Db
    End Sub

    <Fact>
    Public Sub uspCustomerLevels_ends_at_a_parent_that_is_gone()
        ' A location whose parent customer was removed counts itself and the missing parent.
        m_Db.Execute_Sql("insert tblCustomer (CustomerId, ParentId, CName, CIsActive, RecordType) values ('6f1c2a52-0b7e-4c1b-9e55-2d0f3c4b5a61', '0d7e5b3a-1c2f-4e6d-8a9b-7c6d5e4f3a21', 'Adams Barn', -1, 1)")
        ' The count is read from the first column of the first row; the inserted ParentId matches
        ' no customer row.
        Using dt = m_Db.Execute_DataTable("exec uspCustomerLevels @customerid = '6f1c2a52-0b7e-4c1b-9e55-2d0f3c4b5a61'")
            Assert.Equal(2, CInt(dt.Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub vwReportProspectJobItems_leaves_out_the_items_of_a_deleted_prospect_job()
        ' A prospect of RecordType 10 with two jobs of RecordType 12 under it, one with Deleted 0
        ' and one with Deleted -1; only the first should reach the view.
        m_Db.Execute_Sql("insert tblCustomer (CustomerId, CName, CIsActive, RecordType) values ('3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c41', 'Dalton', -1, 10)")
        m_Db.Execute_Sql("insert tblCustomer (CustomerId, ParentId, CName, CIsActive, RecordType, Deleted) values ('3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c42', '3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c41', 'Dalton Roof', -1, 12, 0)")
        m_Db.Execute_Sql("insert tblCustomer (CustomerId, ParentId, CName, CIsActive, RecordType, Deleted) values ('3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c43', '3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c41', 'Dalton Shed', -1, 12, -1)")
        ' Each job gets the same printable item, so the two rows differ only in their job's
        ' Deleted flag; the suffixes complete the job ids inserted above.
        For Each job In {"42", "43"}
            m_Db.Execute_Sql("insert tblJobItem (CustomerId, JItemRef, JItemPrintOnWO, JItemGroupType) values ('3a5e7c9b-1d2f-4a6b-8c0d-9e8f7a6b5c" & job & "', 'Gutters', -1, 'GroupSub')")
        Next
        Using dt = m_Db.Execute_DataTable("select [Job Name] from vwReportProspectJobItems where [Prospect Name] = 'Dalton'")
            Assert.Equal({"Dalton Roof"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub fnNamedValue_returns_the_value_of_the_whole_name()
        ' "A" is only the start of the names AB and ABC, which come first.
        Assert.Equal("2", m_Db.Execute_DataTable("select dbo.fnNamedValue(N'AB=1;A=2', N';', N'=', N'A', null)").Rows(0)(0).ToString)
        ' An unrelated pair comes first and the longer name ABC precedes A, so the match must be
        ' on the whole name, not on position or on a prefix.
        Assert.Equal("2", m_Db.Execute_DataTable("select dbo.fnNamedValue(N'X=0;ABC=1;A=2', N';', N'=', N'A', null)").Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub fnTimeOnly_writes_a_time_after_midnight_as_12_AM()
        ' Hour zero is written as 12 in the 12-hour form, with AM, rather than as 0.
        Assert.Equal("12:15 AM", m_Db.Execute_DataTable("select dbo.fnTimeOnly('2026-12-14 00:15')").Rows(0)(0).ToString)
    End Sub

    <Fact>
    Public Sub GetScheduler_gives_a_custom_date_row_its_own_duration()
        ' The demo user that Create_Blank_Database adds serves as the scheduled employee.
        Dim demo = m_Db.Execute_Scalar_Integer("select UserId from tblUser where UInitial = 'DEMO'")
        ' SchedStart and SchedEnd are minutes after midnight: 540 to 600 is 9:00 to 10:00 on the
        ' job's own day, a 60-minute span the custom row must not take on.
        m_Db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, SchedUserId, SchedDate, SchedStart, SchedEnd) values ('Baker', -1, 2, 1, " & demo & ", '2026-12-14', 540, 600)")
        Dim id = m_Db.Execute_DataTable("select CustomerId from tblCustomer where CName = 'Baker'").Rows(0)(0).ToString
        ' A custom date row on the following day from 480 to 720 minutes, that is 8:00 to 12:00,
        ' so the scheduler asked for that day should return 8:00 and 720 - 480 = 240 minutes
        ' rather than the job's 60.
        m_Db.Execute_Sql("insert tblJobCustomDates (CustomerId, CustomDate, CustomStart, CustomEnd, CustomUserId) values ('" & id & "', '2026-12-15', 480, 720, " & demo & ")")
        Using dt = m_Db.Execute_DataTable("exec uspGetScheduler @StartDate = '12/15/2026', @EndDate = '12/15/2026', @TechString = '" & demo & "'")
            Dim row = dt.Select("CName = 'Baker'").Single()
            Assert.Equal(#2026-12-15 08:00#, CDate(row("SchedStart")))
            Assert.Equal(240, CInt(row("Duration")))
        End Using
    End Sub

    <Fact>
    Public Sub ReportJobs_shows_the_whole_job_total_due_on_a_job_with_no_payment()
        m_Db.Execute_Sql("insert tblItemList (FullName, ListType) values ('Labor', 0)")
        m_Db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType) values ('Adams', -1, 0)")
        ' The job is placed under its customer by selecting the customer's generated id as its
        ' ParentId.
        m_Db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, ParentId) select 'Roof', -1, 2, 1, CustomerId from tblCustomer where CName = 'Adams'")
        ' One item, quantity 1 at rate 150 with amount 150; with no payment recorded, Total Due
        ' should equal the whole Job Total of 150.
        m_Db.Execute_Sql("insert tblJobItem (CustomerId, JItemRef, JItemQuantity, JItemRate, JItemAmount, JItemPrintOnWO) select CustomerId, 'Labor', 1, 150, 150, -1 from tblCustomer where CName = 'Roof'")
        Using dt = m_Db.Execute_DataTable("select [Job Total], [Total Due] from vwReportJobs where [Job Name] = 'Roof'")
            Assert.Equal(150D, CDec(dt.Rows(0)("Job Total")))
            Assert.Equal(150D, CDec(dt.Rows(0)("Total Due")))
        End Using
    End Sub

    <Fact>
    Public Sub ReportJobItems_leaves_out_the_items_of_a_deleted_job()
        m_Db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType) values ('Carter', -1, 0)")
        ' The job is inserted already marked Deleted (-1), so its item must not appear in the
        ' report view.
        m_Db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, Deleted, ParentId) select 'Fence', -1, 2, 1, -1, CustomerId from tblCustomer where CName = 'Carter'")
        m_Db.Execute_Sql("insert tblJobItem (CustomerId, JItemRef, JItemAmount, JItemPrintOnWO, JItemGroupType) select CustomerId, 'Posts', 80, -1, 'GroupSub' from tblCustomer where CName = 'Fence'")
        ' Counting rather than reading rows lets an empty result pass without indexing a missing
        ' row.
        Assert.Equal(0, m_Db.Execute_Scalar_Integer("select count(*) from vwReportJobItems where [Job Name] = 'Fence'"))
    End Sub

End Class
