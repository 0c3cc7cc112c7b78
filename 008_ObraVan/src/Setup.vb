' Loads company-wide settings from one row of tblSetup and tblSetup2, and keeps the Database it
' was built with for later queries. The read-only flags, such as country, customer memo and batch
' item description type, are fixed at construction. The other public fields are set by callers as
' per-run state for batch, contract, credit memo and history work. ContractCompJobsDesc is tied to
' IsCompJobsDescAdded, so assigning completed-jobs text marks it as still to be added.
Imports MiroRia.Data
Imports System.Data.SqlClient
Imports Intuit.Ipp.Data

Public Class Setup
    Private mDb As Database

    Public ReadOnly UseCustomerMemo As Boolean
    Public ReadOnly IsCA As Boolean

    Public IsBatch As Boolean
    ' JobBillType is from tblJobBillType for the record with SSJobBillTypeId = 15 (ie. BillForServicePerformed)
    Public JobBillType As Integer
    Public CustomerIdStr As String
    Public SchedDate As Date = Nothing
    Public ReadOnly BatchItemDescType As Integer
    ''' <summary>
    ''' Assigning Nothing to an enum gives its zero value, not an empty state.
    ''' </summary>
    Public CAGlobalTaxCalculation As GlobalTaxCalculationEnum = Nothing


    Public IsContract As Boolean
    Public ContractIdStr As String
    Private mContractCompJobsDesc As String
    Public IsCompJobsDescAdded As Boolean = True    ' in batch mode when job created, we want to make sure this msg about completed jobs is just added once per contract per batch job creation

    Public Property ContractCompJobsDesc As String
        Get
            Return mContractCompJobsDesc
        End Get
        Set(ByVal value As String)
            mContractCompJobsDesc = value
            ' A non-blank description clears IsCompJobsDescAdded to mark the text as not yet
            ' added. Blank or Nothing leaves the flag alone, and nothing here sets it back to
            ' True.
            If Not String.IsNullOrWhiteSpace(value) AndAlso IsCompJobsDescAdded Then
                IsCompJobsDescAdded = False
            End If
        End Set
    End Property
    ' MonthsBetweenBills is from tblBillType in SS for the record with SSBillTypeId = 14 (ie. Bill complete jobs as a group on recurring basis)
    Public MonthsBetweenBills As Integer
    ' ContractLengthMonths is from tblContract in SS for the record with ContractId = ContractId variable
    Public ContractLengthMonths As Integer

    Public IsCreditMemo As Boolean
    Public MsgCustomerInvoice As String
    Public MsgCustomerEstimate As String

    Public UseOfficeAddressOnInvoice As Boolean = False
    Public SAddress1 As String
    Public SAddress2 As String
    Public SCity As String
    Public SState As String
    Public SZip As String

    Public BatchStartDate As Date
    Public BatchEndDate As Date

    Public HistoryTableId As Guid
    Public HistoryTableName As String


    ''' <summary>
    ''' Hidden so every instance must be built from a Database.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal db As Database)
        mDb = db

        ' The two tables are cross-joined with no condition and TOP 1 keeps a single row. The
        ' column order here must match the ordinal reads below.
        Using cmd As New SqlCommand("select top 1 s.SQBUSorCA, s.QBOSendCustomerMemo, t.BatchInvoiceItemDescType, s.MsgCustomerInvoice, s.MsgCustomerEstimate, t.UseOfficeAddressOnInvoice, s.SAddress1, s.SAddress2, s.SCity, s.SState, s.SZip from dbo.tblSetup s, dbo.tblSetup2 t")
            Using dRow As IDataReader = db.Execute_DataReader(cmd, CommandBehavior.Default)
                ' If no row comes back, every setting keeps its default of False, zero or Nothing.
                If dRow.Read Then
                    If Not dRow.IsDBNull(0) Then
                        ' For example, "ca" or "CA" gives True and "US" gives False; NULL leaves
                        ' False.
                        IsCA = dRow.GetString(0).ToUpper() = "CA"
                    End If
                    If Not dRow.IsDBNull(1) Then
                        ' The column is read as a 16-bit integer, and any nonzero value turns the
                        ' memo on.
                        Me.UseCustomerMemo = dRow.GetInt16(1) <> 0
                    End If
                    If Not dRow.IsDBNull(2) Then
                        Me.BatchItemDescType = dRow.GetInt32(2)
                    End If
                    If Not dRow.IsDBNull(3) Then
                        MsgCustomerInvoice = dRow.GetString(3)
                    End If
                    If Not dRow.IsDBNull(4) Then
                        MsgCustomerEstimate = dRow.GetString(4)
                    End If
                    If Not dRow.IsDBNull(5) Then
                        UseOfficeAddressOnInvoice = dRow.GetInt16(5) <> 0
                    End If
                    If Not dRow.IsDBNull(6) Then
                        SAddress1 = dRow.GetString(6)
                    End If
                    If Not dRow.IsDBNull(7) Then
                        SAddress2 = dRow.GetString(7)
                    End If
                    If Not dRow.IsDBNull(8) Then
                        SCity = dRow.GetString(8)
                    End If
                    If Not dRow.IsDBNull(9) Then
                        SState = dRow.GetString(9)
                    End If
                    If Not dRow.IsDBNull(10) Then
                        SZip = dRow.GetString(10)
                    End If
                End If

            End Using
        End Using

    End Sub

    Public ReadOnly Property Db() As Database
        Get
            Return mDb
        End Get
    End Property

End Class
