' Upgrades the target database held in m_Target in a fixed order. It changes
' tblCustomer.CResaleNumber and rebuilds the view that depends on it, creates the contract history
' tables, and points tblPayment's contract key at them. It also adds setup and transaction
' columns, creates a seeded setup table, and rebuilds a series of procedures and views through
' do_Table. Most steps first check whether the column, table or view already exists, or check the
' column's size, so a rerun skips work already done, while the do_Table rebuilds with no guard run
' every time. Any do_Table failure throws and ends the method, so no later step runs.
Partial Public Class Conversion
    Implements IConversion

    Public Sub do_Update_1_0_154()
        Dim Table As ITable

        ' The size check is the only thing that keeps the column change from repeating.
        ' nvarchar(16) stores two bytes per character, which is 32 bytes in all.
        If m_Target.Field_Size("tblCustomer", "CResaleNumber") < 32 Then
            If m_Target.View_Exists("vwSearchEquipment") Then

                ' need to drop the vwSearchEquipment view. change to CResaleNumber field makes a column unbindable.
                m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
            End If

            ' have to change it to nvarchar to support it's use in SQL where clauses
            m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CResaleNumber nvarchar(16) null")
            ' The view was either dropped above or never existed, so it is rebuilt here only after
            ' the column has its new type.
            Table = New vwSearchEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSearchEquipment.")
        End If

        ' Creates the view if the size check skipped the branch above and the view is still
        ' missing, for example when the column is already at its final size.
        If Not m_Target.View_Exists("vwSearchEquipment") Then
            Table = New vwSearchEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSearchEquipment.")
        End If

        ' The foreign key on tblPayment is replaced only when tblContractHistory is created here,
        ' so a rerun leaves the existing constraint as it is.
        If Not m_Target.Table_Exists("tblContractHistory") Then
            Dim tblContractHistory As ITable = New tblContractHistory(Nothing, m_Target)
            If Not do_Table(Nothing, tblContractHistory, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblContractHistory.")
            End If
            ' The old constraint has the same name as the new one, so it must be dropped before
            ' the add or the add would fail.
            If m_Target.ForeignKey_Exists("FK_tblPayment_ContractId") Then
                m_Target.Execute_Sql("alter table dbo.tblPayment " &
                                     "drop constraint FK_tblPayment_ContractId;")
            End If
            ' tblPayment.ContractId references tblWorkOrder.Id and now references tblContractHistory.Id
            ' tblContractHistory contains archives of signed contracts.
            m_Target.Execute_Sql("alter table dbo.tblPayment " &
                                 "add constraint FK_tblPayment_ContractId foreign key(ContractId) references dbo.tblContractHistory(Id);")
        End If

        ' Each history table is created only if it is missing, and each one throws on failure
        ' before the next table is attempted.
        If Not m_Target.Table_Exists("tblContractHistoryEquipment") Then
            Dim tblContractHistoryEquipment As ITable = New tblContractHistoryEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, tblContractHistoryEquipment, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblContractHistoryEquipment.")
            End If
        End If

        If Not m_Target.Table_Exists("tblContractHistoryItem") Then
            Dim tblContractHistoryItem As ITable = New tblContractHistoryItem(Nothing, m_Target)
            If Not do_Table(Nothing, tblContractHistoryItem, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblContractHistoryItem.")
            End If
        End If

        If Not m_Target.Table_Exists("tblContractHistoryJob") Then
            Dim tblContractHistoryJob As ITable = New tblContractHistoryJob(Nothing, m_Target)
            If Not do_Table(Nothing, tblContractHistoryJob, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblContractHistoryJob.")
            End If
        End If

        ' These objects are rebuilt on every run, after the contract history tables have been
        ' ensured above.
        Table = New uspAppendContractHistory(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendContractHistory.")

        Table = New vwContractInvoice(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwContractInvoice.")

        Table = New uspReceiveHppPayment(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspReceiveHppPayment.")

        ' Because the column is not null with a default, existing tblSetup2 rows get 0 when it is
        ' added, so no backfill is needed.
        If Not m_Target.Field_Exists("tblSetup2", "EnableEmailContractInvoiceAfterPosting") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add " &
                                 "EnableEmailContractInvoiceAfterPosting smallint not null " &
                                 "constraint DF_tblSetup2_EnableEmailContractInvoiceAfterPosting default ((0));")
        End If

        If Not m_Target.Table_Exists("tblSetupEmailContractInvoice") Then
            Dim tblSetupEmailContractInvoice As ITable = New tblSetupEmailContractInvoice(Nothing, m_Target)
            If Not do_Table(Nothing, tblSetupEmailContractInvoice, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupEmailContractInvoice.")
            End If
            ' Initial rows are inserted only when the table is created in this run, so reruns
            ' never seed it twice.
            tblSetupEmailContractInvoice.Insert_Initial_Data()
        End If

        Table = New uspiFleetJobsNew(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspiFleetJobsNew.")

        ' The transaction columns are nullable, so existing history and batch invoice rows stay
        ' valid without a value.
        If Not m_Target.Field_Exists("tblHistory", "TxnDate") Then
            m_Target.Execute_Sql("alter table dbo.tblHistory " &
                                 "add TxnDate datetime NULL;")
        End If

        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnNumber") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice " &
                                 "add TxnNumber nvarchar(50) NULL;")
        End If

        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnDate") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice " &
                                 "add TxnDate datetime NULL;")
        End If

        ' These procedures are rebuilt after the TxnDate and TxnNumber columns have been added
        ' above.
        Table = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendHistory.")

        Table = New usptmpWORptCustom(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORptCustom.")

        Table = New usptmpWORptCustomGetRecord(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORptCustomGetRecord.")

        Table = New uspGetCustomerHistory(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetCustomerHistory.")

        Table = New usptmpPostBatchWorkOrders(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpPostBatchWorkOrders.")

        Table = New uspGetBatchInvoices(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetBatchInvoices.")

        Table = New usptmpPostBatchWorkOrdersGetRecord(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpPostBatchWorkOrdersGetRecord.")

        ' The column is not null with a named default, so each existing tblSetup row takes the
        ' default value when the column is added.
        If Not m_Target.Field_Exists("tblSetup", "HPPButtonColor") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add " &
                                 "HPPButtonColor int not " &
                                 "null constraint DF_tblSetup_HPPButtonColor default ((16711680));")
        End If

    End Sub
End Class
