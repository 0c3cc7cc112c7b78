Imports UpgradeDatabase

''' <summary>
''' What the procedures and views that the upgrade creates give back to the front end, on a blank
''' database on the SQL Server stand-in (stubs/SqlServer).
''' </summary>
Public Class ScheduleAndReportTests
    Implements IClassFixture(Of BlankDatabase)

    Private ReadOnly db As Database

    Public Sub New(blank As BlankDatabase)
        db = blank.Db
    End Sub

    <Fact>
    Public Sub GetScheduler_gives_a_custom_date_row_its_own_duration()
        Dim demo = db.Execute_Scalar_Integer("select UserId from tblUser where UInitial = 'DEMO'")
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, SchedUserId, SchedDate, SchedStart, SchedEnd) values ('Baker', -1, 2, 1, " & demo & ", '2026-12-14', 540, 600)")
        Dim id = db.Execute_DataTable("select CustomerId from tblCustomer where CName = 'Baker'").Rows(0)(0).ToString
        db.Execute_Sql("insert tblJobCustomDates (CustomerId, CustomDate, CustomStart, CustomEnd, CustomUserId) values ('" & id & "', '2026-12-15', 480, 720, " & demo & ")")
        Using dt = db.Execute_DataTable("exec uspGetScheduler @StartDate = '12/15/2026', @EndDate = '12/15/2026', @TechString = '" & demo & "'")
            Dim row = dt.Select("CName = 'Baker'").Single()
            Assert.Equal(#2026-12-15 08:00#, CDate(row("SchedStart")))
            Assert.Equal(240, CInt(row("Duration")))
        End Using
    End Sub

    <Fact>
    Public Sub ReportJobs_shows_the_whole_job_total_due_on_a_job_with_no_payment()
        db.Execute_Sql("insert tblItemList (FullName, ListType) values ('Labor', 0)")
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType) values ('Adams', -1, 0)")
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, ParentId) select 'Roof', -1, 2, 1, CustomerId from tblCustomer where CName = 'Adams'")
        db.Execute_Sql("insert tblJobItem (CustomerId, JItemRef, JItemQuantity, JItemRate, JItemAmount, JItemPrintOnWO) select CustomerId, 'Labor', 1, 150, 150, -1 from tblCustomer where CName = 'Roof'")
        Using dt = db.Execute_DataTable("select [Job Total], [Total Due] from vwReportJobs where [Job Name] = 'Roof'")
            Assert.Equal(150D, CDec(dt.Rows(0)("Job Total")))
            Assert.Equal(150D, CDec(dt.Rows(0)("Total Due")))
        End Using
    End Sub

    <Fact>
    Public Sub ReportJobItems_leaves_out_the_items_of_a_deleted_job()
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType) values ('Carter', -1, 0)")
        db.Execute_Sql("insert tblCustomer (CName, CIsActive, RecordType, CJobStatus, Deleted, ParentId) select 'Fence', -1, 2, 1, -1, CustomerId from tblCustomer where CName = 'Carter'")
        db.Execute_Sql("insert tblJobItem (CustomerId, JItemRef, JItemAmount, JItemPrintOnWO, JItemGroupType) select CustomerId, 'Posts', 80, -1, 'GroupSub' from tblCustomer where CName = 'Fence'")
        Assert.Equal(0, db.Execute_Scalar_Integer("select count(*) from vwReportJobItems where [Job Name] = 'Fence'"))
    End Sub

End Class

''' <summary>One blank database with the demo data, shared by the cases of a class.</summary>
Public Class BlankDatabase
    Public ReadOnly Db As Database = Jobs.Blank_Database("ud_sql_results", True)
End Class
