' Brings a target SQL Server database forward through schema versions 1.0.115 to 1.0.119, with one
' public method per version, all working on the shared m_Target connection. Each method mixes two
' kinds of step. One rebuilds a database object (a function, view, stored procedure or trigger) by
' passing a new object built over m_Target to do_Table. The other runs an ALTER statement directly
' through Execute_Sql. Column, trigger, function and index changes are guarded by existence or
' size checks, so running a method again skips them. Views and procedures are handed to do_Table
' on every run. A False from do_Table throws at once, and steps the method already finished stay
' applied because nothing here undoes them.
Imports SSSettings.Settings
Imports MiroRia
Imports ObraVan.Helper

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' The function is created only when Function_Exists reports it missing, so an existing
    ''' definition is left untouched. Every view in the list that follows goes through do_Table on
    ''' each run.
    ''' </summary>
    Public Sub do_Update_1_0_115()
        If Not m_Target.Function_Exists("fnFormatCityStateZip") Then
            If Not do_Table(Nothing, New fnFormatCityStateZip(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnFormatCityStateZip.")
            End If
        End If
        ' Every do_Table call gets Nothing for its other three arguments and a fresh object bound
        ' to m_Target. A False result throws an exception naming that object, so the views after
        ' it in this method are not rebuilt on that run.
        If Not do_Table(Nothing, New vwReportCustomers(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCustomers.")
        End If
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If
        If Not do_Table(Nothing, New vwReportScheduling(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduling.")
        End If
        If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If
        If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If
        If Not do_Table(Nothing, New vwReportCorrespondence(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCorrespondence.")
        End If
        If Not do_Table(Nothing, New vwReportQA(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportQA.")
        End If
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
        If Not do_Table(Nothing, New vwReportJobCommission(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobCommission.")
        End If
        If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobItems.")
        End If
        If Not do_Table(Nothing, New vwReportJobAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryCommission.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        End If
        If Not do_Table(Nothing, New vwReportEquipment(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportEquipment.")
        End If
        If Not do_Table(Nothing, New vwReportContract(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportContract.")
        End If
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportAssetUsage.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        End If
        If Not do_Table(Nothing, New vwReportProspects(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspects.")
        End If
        If Not do_Table(Nothing, New vwReportProspectJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobs.")
        End If
        If Not do_Table(Nothing, New vwReportProspectJobItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
        End If
        If Not do_Table(Nothing, New vwReportLocations(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportLocations.")
        End If
        If Not do_Table(Nothing, New vwReportProspectLocations(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectLocations.")
        End If
        If Not do_Table(Nothing, New vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportTimesheets.")
        End If
        ' The column is added as a nullable datetime, so existing tblSetup2 rows read NULL. The
        ' Field_Exists guard makes a second run skip the ALTER instead of failing on a duplicate
        ' column.
        If Not m_Target.Field_Exists("tblSetup2", "POAndBillSyncTime") Then
            Dim sSQL As String = "alter table dbo.tblSetup2 add POAndBillSyncTime " & _
                                "[datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds vwReportJobs once more and then adds a nullable AFileName column. Existing asset
    ''' rows get NULL, and a rerun skips the column through the Field_Exists check.
    ''' </summary>
    Public Sub do_Update_1_0_116()
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If
        If Not m_Target.Field_Exists("tblAssets", "AFileName") Then
            Dim sSQL As String = "alter table dbo.tblAssets add AFileName " & _
                                 "nvarchar(255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' The longest step. It rebuilds a correspondence function and its views, adds purchase-order
    ''' flag columns and two triggers, sets up a sequenced queue, and then makes a second pass over
    ''' the report views. vwReportJobs, vwReportJobItems, vwReportHistory and vwReportHistoryItems
    ''' go through do_Table more than once within this method.
    ''' </summary>
    Public Sub do_Update_1_0_117()
        If Not do_Table(Nothing, New fnCorrespondenceTypeToString(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnCorrespondenceTypeToString.")
        End If
        If Not do_Table(Nothing, New vwReportCorrespondence(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCorrespondence.")
        End If
        If Not do_Table(Nothing, New vwReportQA(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportQA.")
        End If
        ' The procedure is passed to do_Table with no existence check, so it goes through on every
        ' run, just like the views.
        If Not do_Table(Nothing, New uspUpdateWorkForce(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
        End If
        ' Adding a NOT NULL column to a table that already has rows works only because the DEFAULT
        ' supplies the value. Existing setup rows therefore read 0. Naming the constraint
        ' DF_tblSetup_RALDAVIAEnablePO gives it a fixed name rather than one chosen by the server.
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEnablePO") Then
            Dim sSQL As String = "alter table dbo.tblSetup add RALDAVIAEnablePO " & _
                                    "smallint NOT NULL CONSTRAINT DF_tblSetup_RALDAVIAEnablePO " & _
                                    "DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If
        ' Triggers are created only when Trigger_Exists returns False. An existing trigger with
        ' the same name is kept as it is, even if its body differs from what do_Table would
        ' create.
        If Not m_Target.Trigger_Exists("trgInventoryLocation") Then
            If Not do_Table(Nothing, New trgInventoryLocation(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trgInventoryLocation.")
            End If
        End If
        If Not m_Target.Trigger_Exists("trgQBNames") Then
            If Not do_Table(Nothing, New trgQBNames(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trgQBNames.")
            End If
        End If
        ' Same pattern as RALDAVIAEnablePO: NOT NULL with a named default of 0, so existing purchase
        ' orders read 0.
        If Not m_Target.Field_Exists("tblPurchaseOrder", "raldaViaPO") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add raldaViaPO " & _
                                    "smallint NOT NULL CONSTRAINT DF_tblPurchaseOrder_raldaViaPO " & _
                                    "DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If
        ' Follows the same NOT NULL, named DEFAULT 0 pattern at item level, so purchase order
        ' items that already exist read 0 for raldaViaReceived.
        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "raldaViaReceived") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrderItem add raldaViaReceived " & _
                                    "smallint NOT NULL CONSTRAINT DF_tblPurchaseOrderItem_raldaViaReceived " & _
                                    "DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If
        ' Totals views are rebuilt after the purchase-order columns above are in place. The job
        ' and history report views follow them.
        If Not do_Table(Nothing, New vwJobTotals(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwJobTotals.")
        End If
        If Not do_Table(Nothing, New vwGetHistoryItemTotals(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwGetHistoryItemTotals.")
        End If
        If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobItems.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        End If
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If
        If Not do_Table(Nothing, New uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If
        ' A nullable nvarchar(255) column, so existing tblSetup2 rows read NULL until something
        ' writes a company name.
        If Not m_Target.Field_Exists("tblSetup2", "QBCompanyName") Then
            Dim sSQL As String = "alter table dbo.tblSetup2 add QBCompanyName " & _
                                 "nvarchar(255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If
        ' Adding an IDENTITY column numbers the existing rows as well. SQL Server allows one
        ' IDENTITY column per table, so this fails if raldaVia_Queue already has another.
        If Not m_Target.Field_Exists("raldaVia_Queue", "Seq") Then
            Dim sSQL As String = "alter table dbo.raldaVia_Queue add Seq " & _
                                 "bigint IDENTITY;"
            m_Target.Execute_Sql(sSQL)
        End If
        ' This statement carries its own guard. The IF NOT EXISTS lookup against sysindexes by
        ' index name means it runs on every call but creates the index only once. It has to come
        ' after the Seq column is added, because the index is built on Seq. UNIQUE succeeds
        ' because the IDENTITY values just assigned to existing rows are all distinct.
        Dim sIndexSQL As String = "if not exists(Select * from sysindexes where name ='IX_raldaVia_Queue_Seq') " & _
                         "CREATE UNIQUE NONCLUSTERED INDEX IX_raldaVia_Queue_Seq ON dbo.raldaVia_Queue " & _
                         "(Seq ASC) " & _
                         "ON [PRIMARY];"
        m_Target.Execute_Sql(sIndexSQL)
        ' The queue procedure is rebuilt only after Seq and its index exist.
        If Not do_Table(Nothing, New uspGetFleetQueue(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetFleetQueue.")
        End If
        ' Second pass over the report views, run after the column, trigger and queue changes
        ' above. It repeats the 1.0.115 list except vwReportCorrespondence and vwReportQA, which
        ' were rebuilt at the start of this method.
        If Not do_Table(Nothing, New vwReportCustomers(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCustomers.")
        End If
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If
        If Not do_Table(Nothing, New vwReportScheduling(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduling.")
        End If
        If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If
        If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If
        If Not do_Table(Nothing, New vwReportJobCommission(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobCommission.")
        End If
        If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobItems.")
        End If
        If Not do_Table(Nothing, New vwReportJobAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")
        End If
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryCommission.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        End If
        If Not do_Table(Nothing, New vwReportEquipment(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportEquipment.")
        End If
        If Not do_Table(Nothing, New vwReportContract(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportContract.")
        End If
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportAssetUsage.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        End If
        If Not do_Table(Nothing, New vwReportProspects(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspects.")
        End If
        If Not do_Table(Nothing, New vwReportProspectJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobs.")
        End If
        If Not do_Table(Nothing, New vwReportProspectJobItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
        End If
        If Not do_Table(Nothing, New vwReportLocations(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportLocations.")
        End If
        If Not do_Table(Nothing, New vwReportProspectLocations(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectLocations.")
        End If
        If Not do_Table(Nothing, New vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportTimesheets.")
        End If
        ' Same NOT NULL plus named DEFAULT pattern, but typed int instead of the smallint used for
        ' the purchase-order flags. Existing rows read 0.
        If Not m_Target.Field_Exists("tblSetup2", "QBIsUsingPriceLevels") Then
            Dim sSQL As String = "alter table dbo.tblSetup2 add QBIsUsingPriceLevels " & _
                                  "int NOT NULL CONSTRAINT DF_tblSetup2_QBIsUsingPriceLevels " & _
                                  "DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If
        ' Nullable nvarchar(255), so existing handset rows read NULL. The Field_Exists guard makes
        ' reruns skip it.
        If Not m_Target.Field_Exists("raldaVia_Handsets", "UFullName") Then
            Dim sSQL As String = "alter table dbo.raldaVia_Handsets add UFullName " & _
                                 "nvarchar(255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Adds a nullable ship-to name column to tblCustomer, then rebuilds two summary views through
    ''' do_Table. Either rebuild throws on failure.
    ''' </summary>
    Public Sub do_Update_1_0_118()
        If Not m_Target.Field_Exists("tblCustomer", "CSShipToAddressName") Then
            Dim sSQL As String = "alter table dbo.tblCustomer add CSShipToAddressName " & _
                                 "nvarchar(255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If
        If Not do_Table(Nothing, New vwWorkOrderSummary(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwWorkOrderSummary.")
        End If
        If Not do_Table(Nothing, New vwContractTotals(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwContractTotals.")
        End If
    End Sub

    ''' <summary>
    ''' Sets column lengths on customer, bill, purchase order, history and user tables. Each change
    ''' runs only while Field_Size reports less than a fixed threshold. Every threshold is exactly
    ''' twice the new nvarchar length: 100 for 50, 42 for 21, 200 for 100 and 510 for 255. If
    ''' Field_Size reports bytes, as two bytes per nvarchar character would give, a column already
    ''' at its target length reports the threshold itself and is skipped.
    ''' </summary>
    Public Sub do_Update_1_0_119()
        ' For example, CCompanyName at nvarchar(50) reports 100, the test 100 < 100 is False, and
        ' nothing is done. A size of 60 passes the test and triggers the drop, alter and rebuild
        ' sequence.
        If m_Target.Field_Size("tblCustomer", "CCompanyName") < 100 Then
            ' vwSearchEquipment is dropped before the column change and recreated through do_Table
            ' right after it. The view is therefore always rebuilt against the new column
            ' definition. If the rebuild fails, the method throws and the view stays dropped.
            If m_Target.View_Exists("vwSearchEquipment") Then
                m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
            End If
            ' The column is left nullable, so existing NULL company names are kept through the
            ' change.
            m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CCompanyName nvarchar(50) null")
            If Not do_Table(Nothing, New vwSearchEquipment(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSearchEquipment.")
            End If
        End If
        ' The threshold 42 matches nvarchar(21), which is 2 × 21.
        If m_Target.Field_Size("tblBill", "BillRefNumber") < 42 Then
            m_Target.Execute_Sql("alter table dbo.tblBill alter column BillRefNumber nvarchar(21) null")
        End If
        ' The threshold 200 matches nvarchar(100).
        If m_Target.Field_Size("tblBill", "BillVendor") < 200 Then
            m_Target.Execute_Sql("alter table dbo.tblBill alter column BillVendor nvarchar(100) null")
        End If
        If m_Target.Field_Size("tblPurchaseOrder", "PONumber") < 42 Then
            m_Target.Execute_Sql("alter table dbo.tblPurchaseOrder alter column PONumber nvarchar(21) null")
        End If
        If m_Target.Field_Size("tblPurchaseOrder", "POVendor") < 200 Then
            m_Target.Execute_Sql("alter table dbo.tblPurchaseOrder alter column POVendor nvarchar(100) null")
        End If
        ' Uses the same 100 threshold and nvarchar(50) as tblCustomer.CCompanyName. Unlike the
        ' customer table, no view is dropped or rebuilt around this change.
        If m_Target.Field_Size("tblHistory", "CCompanyName") < 100 Then
            m_Target.Execute_Sql("alter table dbo.tblHistory alter column CCompanyName nvarchar(50) null")
        End If
        ' This ALTER declares the column NOT NULL. SQL Server rejects it, and Execute_Sql is then
        ' asked to report that failure, if any existing tblUser row has a NULL UInitial.
        If m_Target.Field_Size("tblUser", "UInitial") < 510 Then
            m_Target.Execute_Sql("alter table dbo.tblUser alter column UInitial nvarchar(255) not null")
        End If
        ' UFullName stays nullable, unlike UInitial just above.
        If m_Target.Field_Size("tblUser", "UFullName") < 510 Then
            m_Target.Execute_Sql("alter table dbo.tblUser alter column UFullName nvarchar(255) null")
        End If
        ' The procedure is rebuilt last, after every column change above has been applied.
        If Not do_Table(Nothing, New uspGetLastJobHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetLastJobHistory.")
        End If
    End Sub

End Class
