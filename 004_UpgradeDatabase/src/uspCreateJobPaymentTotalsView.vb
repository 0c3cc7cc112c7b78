''' <summary>
''' For database versions 1.0.195 and later, Create_Table_Sql builds the text of a stored procedure
''' that drops and recreates five payment-total views. Below that version it returns an empty
''' string. The constructor passes the procedure name and both databases to TableBase and sets
''' IsProc. Inside the generated procedure, the CCMerchId from the first tblSetup row chooses
''' between two filters for the job and contract-record views. The history, batch-invoice and
''' contract views are built the same way in either case. Every view is created through
''' sp_executesql because CREATE VIEW must begin its own batch and cannot appear directly in a
''' procedure body.
''' </summary>
Public Class uspCreateJobPaymentTotalsView
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspCreateJobPaymentTotalsView", pSource, pTarget)
        Me.IsProc = True
    End Sub

    ''' <summary>
    ''' Returns the full CREATE PROCEDURE text, or an empty string when the version gate fails.
    ''' pCheckVerision must parse as a System.Version, or the Version constructor throws before
    ''' anything is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim script As New System.Text.StringBuilder

        ' Version compares component by component, not as text: 1.0.200 and 1.0.1000 both pass,
        ' while 1.0.19 fails because 19 is less than 195.
        If New Version(pCheckVerision) >= New Version("1.0.195") Then

            ' Drop_Object is called only when the gate passes, and before any script text is
            ' assembled.
            Drop_Object()
            script.AppendLine("CREATE procedure [dbo].[uspCreateJobPaymentTotalsView] as")
            script.AppendLine("begin")
            script.AppendLine("	set nocount on;")
            script.AppendLine("	declare @script nvarchar(max), @crlf nvarchar(2)")
            script.AppendLine("	declare @CCMerchId nvarchar(12)")
            script.AppendLine("	select @crlf = CHAR(13) + CHAR(10)")
            ' If tblSetup has no rows, or the column holds null, @CCMerchId stays null and the
            ' first branch below is taken.
            script.AppendLine("	select top 1 @CCMerchId = CCMerchId from tblSetup")
            script.AppendLine("")
            ' Each view is dropped when present so the CREATE VIEW statements below do not fail on
            ' an existing object, which lets the procedure run repeatedly with the same outcome.
            script.AppendLine("	if object_id('vwJobPaymentTotals') is not null begin")
            script.AppendLine("		select @script = N'drop view vwJobPaymentTotals'")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            script.AppendLine("	")
            script.AppendLine("	if object_id('vwHistoryPaymentTotals') is not null begin")
            script.AppendLine("		select @script = N'drop view vwHistoryPaymentTotals'")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            script.AppendLine("	")
            script.AppendLine("	if object_id('vwBatchInvoicePaymentTotals') is not null begin")
            script.AppendLine("		select @script = N'drop view vwBatchInvoicePaymentTotals'")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            script.AppendLine("	")
            script.AppendLine("	if object_id('vwContractPaymentTotals') is not null begin")
            script.AppendLine("		select @script = N'drop view vwContractPaymentTotals'")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            script.AppendLine("")
            script.AppendLine("	if object_id('vwContractRecordPaymentTotals') is not null begin")
            script.AppendLine("		select @script = N'drop view vwContractRecordPaymentTotals'")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            script.AppendLine("")
            ' With no merchant id, every payment that passes the PmtTxnID/deposit test counts, as
            ' long as it is not tied to a history, batch invoice or contract. Those linked rows
            ' are left out so the job total does not include them.
            script.AppendLine("	if (@CCMerchId is Null) begin")
            script.AppendLine("		set @script = ")
            script.AppendLine("		N'CREATE VIEW [dbo].[vwJobPaymentTotals] AS' + @crlf")
            script.AppendLine("		+ N'SELECT     CustomerId, SUM(PmtAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("		+ N'FROM         tblPayment' + @crlf")
            script.AppendLine("		+ N'WHERE     ((PmtTxnID IS NULL) OR ((Deposit = -1) AND (DepositItemAdded = 0))) AND (HistoryId IS NULL) AND (BatchInvoiceId IS NULL) AND (ContractId IS NULL)' + @crlf")
            script.AppendLine("		+ N'GROUP BY CustomerId' + @crlf")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("		")
            script.AppendLine("		set @script = ")
            script.AppendLine("		N'CREATE VIEW [dbo].[vwContractRecordPaymentTotals] AS' + @crlf")
            script.AppendLine("		+ N'SELECT     ContractRecordId, SUM(PmtAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("		+ N'FROM         tblPayment' + @crlf")
            ' Unlike the job view, a row with Deposit = -1 counts here whether or not
            ' DepositItemAdded is set.
            script.AppendLine("		+ N'WHERE     ((PmtTxnID IS NULL) OR (Deposit = -1)) AND (ContractRecordId IS NOT NULL)' + @crlf")
            script.AppendLine("		+ N'GROUP BY ContractRecordId' + @crlf")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end")
            ' With a merchant id, a payment must also either carry CCReqType auth with CCRespstat
            ' A, or have CardConnect = 0. The doubled quotes collapse to single quotes when the
            ' dynamic string runs, so the executed text reads CCReqType = 'auth'.
            script.AppendLine("	else begin")
            script.AppendLine("		set @script = ")
            script.AppendLine("		N'CREATE VIEW [dbo].[vwJobPaymentTotals] AS' + @crlf")
            script.AppendLine("		+ N'SELECT     CustomerId, SUM(PmtAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("		+ N'FROM         tblPayment' + @crlf")
            script.AppendLine("		+ N'WHERE     (((PmtTxnID IS NULL) OR ((Deposit = -1) AND (DepositItemAdded = 0))) AND (CCReqType = ''auth'') AND (CCRespstat = ''A'') AND (HistoryId IS NULL) AND (BatchInvoiceId IS NULL) AND (ContractId IS NULL)) OR' + @crlf")
            script.AppendLine("		+ N'          (((PmtTxnID IS NULL) OR ((Deposit = -1) AND (DepositItemAdded = 0))) AND (CardConnect = 0) AND (HistoryId IS NULL) AND (BatchInvoiceId IS NULL) AND (ContractId IS NULL))' + @crlf")
            script.AppendLine("		+ N'GROUP BY CustomerId' + @crlf")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("		")
            script.AppendLine("		set @script = ")
            script.AppendLine("		N'CREATE VIEW [dbo].[vwContractRecordPaymentTotals] AS' + @crlf")
            script.AppendLine("		+ N'SELECT     ContractRecordId, SUM(PmtAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("		+ N'FROM         tblPayment' + @crlf")
            script.AppendLine("		+ N'WHERE     (((PmtTxnID IS NULL) OR (Deposit = -1)) AND ((CCReqType = ''auth'') AND (CCRespstat = ''A'') AND (ContractRecordId IS NOT NULL))) OR' + @crlf")
            script.AppendLine("		+ N'          (((PmtTxnID IS NULL) OR (Deposit = -1)) AND ((CardConnect = 0) AND (ContractRecordId IS NOT NULL)))' + @crlf")
            script.AppendLine("		+ N'GROUP BY ContractRecordId' + @crlf")
            script.AppendLine("		exec sp_executesql @script")
            script.AppendLine("	end ")
            script.AppendLine("	")
            script.AppendLine("	set @script = ")
            script.AppendLine("	N'CREATE VIEW [dbo].[vwHistoryPaymentTotals] AS' + @crlf")
            ' ABS turns a stored applied amount of -125.50 into a PaymentTotal of 125.50. These
            ' three views return one row per qualifying record and do not group or sum.
            script.AppendLine("	+ N'SELECT     HistoryId, ABS(TxnAppliedAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("	+ N'FROM         tblHistory' + @crlf")
            script.AppendLine("	+ N'WHERE     (TxnId IS NOT NULL) AND (TxnType = ''Invoice'')' + @crlf")
            script.AppendLine("	exec sp_executesql @script")
            script.AppendLine("		")
            script.AppendLine("	set @script = ")
            script.AppendLine("	N'CREATE VIEW [dbo].[vwBatchInvoicePaymentTotals] AS' + @crlf")
            script.AppendLine("	+ N'SELECT     BatchInvoiceId, ABS(TxnAppliedAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("	+ N'FROM         tblBatchInvoice' + @crlf")
            script.AppendLine("	+ N'WHERE     (TxnId IS NOT NULL) AND (TxnType = ''Invoice'')' + @crlf")
            script.AppendLine("	exec sp_executesql @script")
            script.AppendLine("	")
            script.AppendLine("	set @script = ")
            script.AppendLine("	N'CREATE VIEW [dbo].[vwContractPaymentTotals] AS' + @crlf")
            ' Id is exposed under the name ContractId, so callers join this view on that column
            ' name.
            script.AppendLine("	+ N'SELECT     Id AS ContractId, ABS(TxnAppliedAmount) AS PaymentTotal' + @crlf")
            script.AppendLine("	+ N'FROM         tblContractHistory' + @crlf")
            script.AppendLine("	+ N'WHERE     (TxnId IS NOT NULL) AND (TxnType = ''Invoice'')' + @crlf")
            script.AppendLine("	exec sp_executesql @script")
            script.AppendLine("end")

        End If

        Return script.ToString

    End Function

End Class
