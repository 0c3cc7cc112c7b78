' Applies the schema upgrades from version 1.0.97 through 1.0.105 to the database held in
' m_Target, as part of the partial Conversion class. Each do_Update method either runs a guarded
' ALTER TABLE through Execute_Sql after checking Field_Exists or Field_Size, or rebuilds a view,
' function, trigger or stored procedure. A rebuild constructs the object against m_Target, hands
' it to do_Table as an ITable, and throws System.Exception when do_Table returns False. Column
' changes are skipped once applied, but most object rebuilds run on every call. Within a method
' steps run in order, and the first failure stops the rest of that method.
Imports SSSQL
Imports SSTable
Imports SSDatabase
Imports SSStoredProcedure
Imports SSTrigger
Imports SSView
Imports SSFunction

Partial Public Class Conversion

    ''' <summary>
    ''' Adds the QBDataChanged column to tblCustomer only when Field_Exists reports it missing, so
    ''' running this update again does nothing.
    ''' </summary>
    Public Sub do_Update_1_0_97()
        ' The guard is needed on a rerun because the column name and the fixed constraint name
        ' DF_tblCustomer_QBDataChanged would both already exist, and a second ALTER would fail.
        If Not m_Target.Field_Exists("tblCustomer", "QBDataChanged") Then
            Dim sCommand As String
            ' NOT NULL can be added to a table that already has rows because the DEFAULT fills
            ' every existing row with 0.
            sCommand = "alter table dbo.tblCustomer add QBDataChanged smallint NOT NULL CONSTRAINT DF_tblCustomer_QBDataChanged DEFAULT ((0));"
            m_Target.Execute_Sql(sCommand)
        End If
    End Sub

    ''' <summary>
    ''' Creates four lookup functions if they are absent, rebuilds twenty-two report views
    ''' unconditionally, then adds a column to tblSetup2. A failure on any object throws before the
    ''' later objects and the tblSetup2 column are reached.
    ''' </summary>
    Public Sub do_Update_1_0_98()
        ' objTable is reused as the ITable handle for every object in this method; each typed
        ' variable exists only to construct one object and receive it back.
        Dim objFunction As fnContractFreqToString
        Dim objTable As ITable
        If Not m_Target.Function_Exists("fnContractFreqToString") Then
            ' The object is built with Nothing as its first argument and the target database as
            ' its second, the same way as every other object in this file.
            objFunction = New SSFunction.fnContractFreqToString(Nothing, m_Target)
            objTable = objFunction
            ' do_Table reports failure by returning False rather than throwing, so the check turns
            ' that result into an exception that names the object and stops the upgrade here.
            If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on fnContractFreqToString.")
            End If
            ' The ITable reference is read back into the typed variable in case do_Table hands
            ' back a different reference. This implicit narrowing only compiles with Option Strict
            ' Off, and it throws at run time if the object is not of the declared type.
            objFunction = objTable
        End If
        ' Each function is created only when Function_Exists reports it missing, so an existing
        ' definition is left as it is. The views below get no such check.
        If Not m_Target.Function_Exists("fnContractLengthToString") Then
            Dim objFunction1 As fnContractLengthToString
            objFunction1 = New SSFunction.fnContractLengthToString(Nothing, m_Target)
            objTable = objFunction1
            If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on fnContractLengthToString.")
            End If
            objFunction1 = objTable
        End If
        If Not m_Target.Function_Exists("fnContractStatusToString") Then
            ' objFunction1 is declared inside each If block, so every block has its own variable
            ' of a different function type and the names do not clash.
            Dim objFunction1 As fnContractStatusToString
            objFunction1 = New SSFunction.fnContractStatusToString(Nothing, m_Target)
            objTable = objFunction1
            If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on fnContractStatusToString.")
            End If
            objFunction1 = objTable
        End If
        If Not m_Target.Function_Exists("fnCorrespondenceTypeToString") Then
            Dim objFunction1 As fnCorrespondenceTypeToString
            objFunction1 = New SSFunction.fnCorrespondenceTypeToString(Nothing, m_Target)
            objTable = objFunction1
            If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on fnCorrespondenceTypeToString.")
            End If
            objFunction1 = objTable
        End If
        ' The views run with no existence check, so whether a view already exists is left to
        ' do_Table. They are processed in the order written.
        Dim objView As vwReportAssets
        objView = New SSView.vwReportAssets(Nothing, m_Target)
        objTable = objView
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportAssets.")
        End If
        objView = objTable

        Dim objView1 As vwReportAssetUsage
        objView1 = New SSView.vwReportAssetUsage(Nothing, m_Target)
        objTable = objView1
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportAssetUsage.")
        End If
        objView1 = objTable

        Dim objView2 As vwReportContract
        objView2 = New SSView.vwReportContract(Nothing, m_Target)
        objTable = objView2
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportContract.")
        End If
        objView2 = objTable

        Dim objView3 As vwReportCorrespondence
        objView3 = New SSView.vwReportCorrespondence(Nothing, m_Target)
        objTable = objView3
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportCorrespondence.")
        End If
        objView3 = objTable

        Dim objView4 As vwReportCustomers
        objView4 = New SSView.vwReportCustomers(Nothing, m_Target)
        objTable = objView4
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportCustomers.")
        End If
        objView4 = objTable

        Dim objView5 As vwReportEquipment
        objView5 = New SSView.vwReportEquipment(Nothing, m_Target)
        objTable = objView5
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportEquipment.")
        End If
        objView5 = objTable

        Dim objView6 As vwReportHistory
        objView6 = New SSView.vwReportHistory(Nothing, m_Target)
        objTable = objView6
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistory.")
        End If
        objView6 = objTable

        Dim objView7 As vwReportHistoryAdditionalTime
        objView7 = New SSView.vwReportHistoryAdditionalTime(Nothing, m_Target)
        objTable = objView7
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        End If

        Dim objView8 As vwReportHistoryAssetUsage
        objView8 = New SSView.vwReportHistoryAssetUsage(Nothing, m_Target)
        objTable = objView8
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        End If
        objView8 = objTable

        Dim objView9 As vwReportHistoryCommission
        objView9 = New SSView.vwReportHistoryCommission(Nothing, m_Target)
        objTable = objView9
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryCommission.")
        End If
        objView9 = objTable

        Dim objView10 As vwReportJobAdditionalTime
        objView10 = New SSView.vwReportJobAdditionalTime(Nothing, m_Target)
        objTable = objView10
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobAdditionalTime.")
        End If
        objView10 = objTable

        Dim objView11 As vwReportJobCommission
        objView11 = New SSView.vwReportJobCommission(Nothing, m_Target)
        objTable = objView11
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobCommission.")
        End If
        objView11 = objTable

        Dim objView12 As vwReportJobItems
        objView12 = New SSView.vwReportJobItems(Nothing, m_Target)
        objTable = objView12
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobItems.")
        End If
        objView12 = objTable

        Dim objView13 As vwReportJobs
        objView13 = New SSView.vwReportJobs(Nothing, m_Target)
        objTable = objView13
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobs.")
        End If
        objView13 = objTable

        Dim objView14 As vwReportLocations
        objView14 = New SSView.vwReportLocations(Nothing, m_Target)
        objTable = objView14
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportLocations.")
        End If
        objView14 = objTable

        Dim objView15 As vwReportProspectJobItems
        objView15 = New SSView.vwReportProspectJobItems(Nothing, m_Target)
        objTable = objView15
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportProspectJobItems.")
        End If
        objView15 = objTable
        Dim objView16 As vwReportProspectJobs
        objView16 = New SSView.vwReportProspectJobs(Nothing, m_Target)
        objTable = objView16
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportProspectJobs.")
        End If
        objView16 = objTable

        Dim objView17 As vwReportProspectLocations
        objView17 = New SSView.vwReportProspectLocations(Nothing, m_Target)
        objTable = objView17
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportProspectLocations.")
        End If
        objView17 = objTable

        Dim objView18 As vwReportProspects
        objView18 = New SSView.vwReportProspects(Nothing, m_Target)
        objTable = objView18
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportProspects.")
        End If
        objView18 = objTable

        Dim objView19 As vwReportQA
        objView19 = New SSView.vwReportQA(Nothing, m_Target)
        objTable = objView19
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportQA.")
        End If
        objView19 = objTable

        Dim objView20 As vwReportScheduling
        objView20 = New SSView.vwReportScheduling(Nothing, m_Target)
        objTable = objView20
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduling.")
        End If
        objView20 = objTable

        Dim objView21 As vwReportToDo
        objView21 = New SSView.vwReportToDo(Nothing, m_Target)
        objTable = objView21
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportToDo.")
        End If
        objView21 = objTable

        'Add the BatchInvoiceItemDescType to the setup2 table for the batch invoicing changes
        If Not m_Target.Field_Exists("tblSetup2", "BatchInvoiceItemDescType") Then
            Dim sCommand As String
            ' The int column gets a named default constraint of 0, so existing tblSetup2 rows read
            ' 0 after the change and the NOT NULL rule holds.
            sCommand =
                "alter table dbo.tblSetup2 add BatchInvoiceItemDescType int not null CONSTRAINT DF_tblSetup2_BatchInvoiceItemDescType default ((0));"
            m_Target.Execute_Sql(sCommand)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds two triggers, one stored procedure and vwReportQA, each unconditionally through
    ''' do_Table. vwReportQA is also handled in do_Update_1_0_98, so both methods process that view.
    ''' </summary>
    Public Sub do_Update_1_0_99()
        Dim objTrigger As trgCustomerSchedule_Update
        ' Triggers and stored procedures use the same ITable and do_Table path as views and
        ' functions, so one failure check covers every object kind.
        objTrigger = New SSTrigger.trgCustomerSchedule_Update(Nothing, m_Target)
        Dim objTable As ITable
        objTable = objTrigger
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If
        objTrigger = objTable

        Dim objTrigger1 As trgJobCustomDates_Update
        objTrigger1 = New SSTrigger.trgJobCustomDates_Update(Nothing, m_Target)
        objTable = objTrigger1
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobCustomDates_Update.")
        End If
        objTrigger1 = objTable

        Dim objStoredProcedure As uspRescheduleRecurringService
        objStoredProcedure = New SSStoredProcedure.uspRescheduleRecurringService(Nothing, m_Target)
        objTable = objStoredProcedure
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If
        objStoredProcedure = objTable

        Dim objView As vwReportQA
        objView = New SSView.vwReportQA(Nothing, m_Target)
        objTable = objView
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportQA.")
        End If
        objView = objTable

    End Sub

    ''' <summary>
    ''' Rebuilds the uspGCalEventInfo stored procedure and then vwReportHistory. If the procedure
    ''' fails, an exception is thrown before the view is touched.
    ''' </summary>
    Public Sub do_Update_1_0_100()
        Dim objStoredProcedure As uspGCalEventInfo
        objStoredProcedure = New SSStoredProcedure.uspGCalEventInfo(Nothing, m_Target)
        Dim objTable As ITable
        objTable = objStoredProcedure
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGCalEventInfo.")
        End If
        objStoredProcedure = objTable

        Dim objView As vwReportHistory
        objView = New SSView.vwReportHistory(Nothing, m_Target)
        objTable = objView
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistory.")
        End If
        objView = objTable
    End Sub

    ''' <summary>
    ''' Rebuilds only vwReportJobItems, through the same construct, do_Table and throw-on-False
    ''' sequence.
    ''' </summary>
    Public Sub do_Update_1_0_101()
        Dim objView As vwReportJobItems
        objView = New SSView.vwReportJobItems(Nothing, m_Target)
        Dim objTable As ITable
        objTable = objView
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobItems.")
        End If
        objView = objTable
    End Sub

    ''' <summary>
    ''' Runs fnContractStatusToString through do_Table with no Function_Exists check. Unlike
    ''' do_Update_1_0_98, which skips the function when it exists, this passes an existing function
    ''' to do_Table as well.
    ''' </summary>
    Public Sub do_Update_1_0_102()
        Dim objFunction As fnContractStatusToString
        objFunction = New SSFunction.fnContractStatusToString(Nothing, m_Target)
        Dim objTable As ITable
        objTable = objFunction
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnContractStatusToString.")
        End If
        objFunction = objTable

    End Sub

    ''' <summary>
    ''' Widens three sales-tax reference columns to nvarchar(255). Each column is checked and
    ''' altered on its own, so one already widened does not block the others.
    ''' </summary>
    Public Sub do_Update_1_0_103()

        ' increase length of sales tax item ref

        If m_Target.Field_Size("tblSalesTax", "CItemSalesTaxRef") < 510 Then
            ' 510 is the byte length of nvarchar(255) at two bytes per character, so the
            ' comparison treats Field_Size as a byte count. For example, an nvarchar(50) column
            ' reports 100 and is widened, while one at 510 or more is skipped and never shrunk.
            ' Not null is restated because ALTER COLUMN falls back to the session's default
            ' nullability when it is left out.
            m_Target.Execute_Sql("alter table dbo.tblSalesTax alter column CItemSalesTaxRef nvarchar(255) not null")
        End If
        If m_Target.Field_Size("tblSalesTaxGroup", "CItemSalesTaxGroupRef") < 510 Then
            ' Same size rule as above, applied to the group table's own reference column.
            m_Target.Execute_Sql("alter table dbo.tblSalesTaxGroup alter column CItemSalesTaxGroupRef nvarchar(255) not null")
        End If
        If m_Target.Field_Size("tblSalesTaxGroup", "CItemSalesTaxRef") < 510 Then
            ' tblSalesTaxGroup has its own CItemSalesTaxRef column, separate from the one in
            ' tblSalesTax, so it gets its own size check and ALTER.
            m_Target.Execute_Sql("alter table dbo.tblSalesTaxGroup alter column CItemSalesTaxRef nvarchar(255) not null")
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds ten report views unconditionally in the order written. The first one for which
    ''' do_Table returns False throws, and the views after it are not processed.
    ''' </summary>
    Public Sub do_Update_1_0_104()
        Dim objView As vwReportJobs
        objView = New SSView.vwReportJobs(Nothing, m_Target)
        Dim objTable As ITable
        objTable = objView
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobs.")
        End If
        objView = objTable

        Dim objView1 As vwReportScheduling
        objView1 = New SSView.vwReportScheduling(Nothing, m_Target)
        objTable = objView1
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduling.")
        End If
        objView1 = objTable

        ' vwReportScheduleAdditionalDates and vwReportScheduleAdditionalEmployees go through the
        ' same do_Table path as the views before them.
        Dim objView2 As vwReportScheduleAdditionalDates
        objView2 = New SSView.vwReportScheduleAdditionalDates(Nothing, m_Target)
        objTable = objView2
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If
        objView2 = objTable

        Dim objView3 As vwReportScheduleAdditionalEmployees
        objView3 = New SSView.vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        objTable = objView3
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If
        objView3 = objTable

        Dim objView4 As vwReportHistory
        objView4 = New SSView.vwReportHistory(Nothing, m_Target)
        objTable = objView4
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistory.")
        End If
        objView4 = objTable

        ' vwReportHistoryAssigns follows vwReportHistory in this sequence, so it is processed only
        ' after vwReportHistory has succeeded.
        Dim objView5 As vwReportHistoryAssigns
        objView5 = New SSView.vwReportHistoryAssigns(Nothing, m_Target)
        objTable = objView5
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
        objView5 = objTable

        Dim objView6 As vwReportAssetUsage
        objView6 = New SSView.vwReportAssetUsage(Nothing, m_Target)
        objTable = objView6
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportAssetUsage.")
        End If
        objView6 = objTable

        Dim objView7 As vwReportProspectJobs
        objView7 = New SSView.vwReportProspectJobs(Nothing, m_Target)
        objTable = objView7
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportProspectJobs.")
        End If
        objView7 = objTable

        Dim objView8 As vwReportJobCommission
        objView8 = New SSView.vwReportJobCommission(Nothing, m_Target)
        objTable = objView8
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportJobCommission.")
        End If
        objView8 = objTable

        Dim objView9 As vwReportHistoryCommission
        objView9 = New SSView.vwReportHistoryCommission(Nothing, m_Target)
        objTable = objView9
        If Not do_Table(Nothing, objTable, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryCommission.")
        End If
        objView9 = objTable
    End Sub

    ''' <summary>
    ''' Adds the UseSMTPForTxtMsg flag to tblSetupEmail once; when Field_Exists finds the column
    ''' already present, nothing runs.
    ''' </summary>
    Public Sub do_Update_1_0_105()
            ' text message change
            ' add field to tblSetupEmail
            If Not m_Target.Field_Exists("tblSetupEmail", "UseSMTPForTxtMsg") Then
                Dim sCommand As String
                ' A bit column with a default of 0 gives every existing tblSetupEmail row the
                ' value false, which satisfies NOT NULL without a separate update.
                sCommand = "alter table dbo.tblSetupEmail add UseSMTPForTxtMsg bit not null CONSTRAINT DF_tblSetupEmail_UseSMTPForTxtMsg default ((0));"
                Me.m_Target.Execute_Sql(sCommand)
            End If

    End Sub

End Class
