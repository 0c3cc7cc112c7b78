''' <summary>
''' Represents a project step tied to a job record: the job's id and status are stored as text in
''' NamedValues and its display name in IValue. NewJobCreated parses an "id|name" message and hands
''' it to UpdateJob, which stores the id, refreshes the status from DL through UpdateJobStatus, and
''' raises JobValueChanged once if anything differed. IsTriggerReady applies the same trigger rules
''' as the email item.
''' </summary>
Public Class JobItem
    Inherits ItemBase

    Friend Event JobValueChanged()

    Public Sub NewJobCreated(msgId As Guid, msg As String)
        Select Case msgId
            Case Is <> Nothing
                Dim parts As String() = msg.Split("|"c)
                ' The message must split into exactly two non-empty parts, so "<guid>|Job 42" is
                ' accepted while a name containing a further | or a missing half is silently
                ' ignored; msg must not be Nothing when msgId is set.
                If (parts.GetLength(0) = 2) AndAlso (Not String.IsNullOrEmpty(parts(0))) AndAlso (Not String.IsNullOrEmpty(parts(1))) Then
                    Dim itmId As Guid = My.Globals.StringToGuid(parts(0))
                    Select Case itmId
                        ' A first part that StringToGuid turns into Guid.Empty is ignored.
                        Case Is <> Nothing
                            UpdateJob(itmId, parts(1))
                        Case Else
                            'do nothing 
                    End Select
                Else
                    'error msg, ignore
                End If
            Case Else
                'do nothing 
        End Select
    End Sub
    Public Property IsTriggerCreate As Boolean
        Get
            Dim val As String = NamedValues("ISTRIGGERCREATE")
            If String.IsNullOrEmpty(val) Then
                Return False
            Else
                Dim bln As Boolean = False
                If Boolean.TryParse(val, bln) Then
                    Return bln
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
            NamedValues("ISTRIGGERCREATE") = IIf(value, Boolean.TrueString, Boolean.FalseString)
        End Set
    End Property

    Public Overrides ReadOnly Property IsTriggerReady As Boolean
        Get
            ' Fires only while the create trigger is on, prerequisites are PRTrue and the item has
            ' not yet fired.
            Return (Me.IsTriggerCreate AndAlso Me.IEnabled = PreReqEvalResult.PRTrue AndAlso Not Me.HasBeenTriggered)
        End Get
    End Property

    Public Overrides Property HasBeenTriggered As Boolean
        Get
            Dim temp As String = NamedValues("HASBEENTRIGGERED")
            If String.IsNullOrEmpty(temp) Then
                Return False
            Else
                Dim bln As Boolean = False
                If Boolean.TryParse(temp, bln) Then
                    Return bln
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
            NamedValues("HASBEENTRIGGERED") = IIf(value, Boolean.TrueString, Boolean.FalseString)
        End Set
    End Property

    Public Property JobStatus As Integer
        Get
            ' Stored as text; -1 is the fallback passed to ToInteger, and UpdateJob writes -1 when
            ' the job is cleared.
            Return CStr(My.Globals.Nz(NamedValues("JOBSTATUS"), "")).ToInteger(-1)
        End Get
        Set(value As Integer)
            NamedValues("JOBSTATUS") = value.ToString
        End Set
    End Property
    Public ReadOnly Property JobStatusString As String
        Get
            Select Case JobStatus
                Case 0
                    Return "Pending"
                Case 1
                    Return "Active"
                Case 2
                    Return "Cancelled"
                Case 3
                    Return "Financial Hold"
                Case 4
                    Return "Completed"
                Case 5
                    Return "Not Awarded"
                ' Codes outside 0 to 5, including the -1 of a cleared job, show as Unknown.
                Case Else
                    Return "Unknown"
            End Select
        End Get
    End Property
    Public Sub UpdateJob(id As Guid, name As String)
        Dim bln As Boolean = False
        ' bln collects whether any stored value changed so JobValueChanged is raised at most once
        ' per call. CustomerId is assigned here before UpdateJobStatus runs, because that call
        ' reads CustomerId to query DL.
        If CustomerId <> id Then
            bln = True
            CustomerId = id
        End If
        Select Case id
            Case Is = Nothing
                ' VB treats Nothing and an empty string as equal, so an IValue of "" counts as
                ' already cleared and alone does not trigger the event.
                If JobStatus <> -1 OrElse IValue <> Nothing Then bln = True
                JobStatus = -1
                IValue = Nothing
            Case Else
                Dim stat As Integer = JobStatus
                UpdateJobStatus()
                ' Comparing against the status saved before the refresh catches a status change
                ' even when the id and name are unchanged.
                If stat <> JobStatus Then bln = True
                If IValue <> name Then
                    bln = True
                    IValue = name
                End If
        End Select
        If bln Then RaiseEvent JobValueChanged()
    End Sub
    Public Sub UpdateJobStatus()
        Select Case CustomerId
            Case Is <> Nothing
                ' With an empty CustomerId the previous JobStatus is left as it is.
                JobStatus = DL.JobStatus(CustomerId)
            Case Else
                'do nothing 
        End Select
    End Sub
    Public Property CustomerId As Guid
        Get
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("CUSTOMERID"), "")))
        End Get
        Set(value As Guid)
            Select Case value
                Case Nothing
                    NamedValues("CUSTOMERID") = Nothing
                Case Else
                    NamedValues("CUSTOMERID") = value.ToString
            End Select
        End Set
    End Property

    Public Sub New(
                  ParentProject As Project,
                  Id As Guid,
                  ParentId As Guid,
                  ILabel As String,
                  IValue As String,
                  ISort As Integer,
                  IEnabled As PreReqEvalResult,
                  IReqOr As Boolean,
                  IExtraInfo As String,
                  DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.JobItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New JobItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function

End Class
