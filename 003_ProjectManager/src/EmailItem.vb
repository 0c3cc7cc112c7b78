''' <summary>
''' Represents an email step of a project whose recipients, template and trigger flags are kept as
''' text entries in the base NamedValues store, while the sent flag lives in IValue. Each Boolean
''' property parses its stored text with Boolean.TryParse and falls back to a fixed default, so
''' missing or malformed text never raises. EmailSent marks Sent from a result message, and
''' IsTriggerReady combines IsTriggerCreate, IEnabled and HasBeenTriggered to decide whether the
''' email should still fire.
''' </summary>
Public Class EmailItem
    Inherits ItemBase

    Public Property CC As String
        Get
            ' A Nothing entry reads back as String.Empty, so callers never see Nothing from CC;
            ' BCC and ToAddress follow the same rule.
            Dim val As String = NamedValues("CC")
            If val Is Nothing Then
                Return String.Empty
            Else
                Return val
            End If
        End Get
        Set(value As String)
            NamedValues("CC") = value
        End Set
    End Property
    Public Property BCC As String
        Get
            Dim val As String = NamedValues("BCC")
            If val Is Nothing Then
                Return String.Empty
            Else
                Return val
            End If
        End Get
        Set(value As String)
            NamedValues("BCC") = value
        End Set
    End Property
    Public Property ToAddress As String
        Get
            Dim val As String = NamedValues("TO")
            If val Is Nothing Then
                Return String.Empty
            Else
                Return val
            End If
        End Get
        Set(value As String)
            NamedValues("TO") = value
        End Set
    End Property
    Public Property TemplateId As Guid
        Get
            ' The stored text goes through Nz and StringToGuid; the setter writes Guid.Empty as
            ' Nothing, so an unset template and an empty one are stored alike.
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("TEMPLATEID"), "")))
        End Get
        Set(value As Guid)
            Select Case value
                Case Nothing
                    NamedValues("TEMPLATEID") = Nothing
                Case Else
                    NamedValues("TEMPLATEID") = value.ToString
            End Select
        End Set
    End Property
    Public Property Sent As Boolean
        Get
            ' Sent is kept in IValue rather than NamedValues; TryParse accepts True or False in
            ' any letter case, so "true" gives True while "yes" or "1" give False.
            If String.IsNullOrEmpty(IValue) Then
                Return False
            Else
                Dim bln As Boolean = False
                If Boolean.TryParse(IValue, bln) Then
                    Return bln
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
            IValue = IIf(value, Boolean.TrueString, Boolean.FalseString)
        End Set
    End Property

    Public Sub EmailSent(msgId As Guid, msg As String)
        ' AndAlso means msg is only read when msgId is not Guid.Empty, and then it must not be
        ' Nothing; a message such as "Send SUCCESS" sets Sent, while any other message leaves Sent
        ' as it was, since this method never clears it.
        If (msgId <> Nothing) AndAlso (msg.IndexOf("success", StringComparison.OrdinalIgnoreCase) >= 0) Then
            Sent = True
        End If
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

    Public Overloads Sub NotifyOtherPropertyChanged()
        MyBase.NotifyOtherPropertyChanged()
    End Sub
    Public Overrides ReadOnly Property IsTriggerReady As Boolean
        Get
            ' All three must hold: the creation trigger is on, prerequisites evaluate to PRTrue,
            ' and the item has not yet fired; once HasBeenTriggered is set True the item stops
            ' reporting ready.
            Return (Me.IsTriggerCreate AndAlso Me.IEnabled = PreReqEvalResult.PRTrue AndAlso Not Me.HasBeenTriggered)
        End Get
    End Property

    Public Property RequireConfirmation As Boolean
        Get
            Dim val As String = NamedValues("REQUIRECONFIRMATION")
            If String.IsNullOrEmpty(val) Then
                ' Unlike the other flags, confirmation defaults to True: an empty or unparsable
                ' entry such as "maybe" yields True, and only explicit "False" text turns it off.
                Return True
            Else
                Dim bln As Boolean = True
                If Boolean.TryParse(val, bln) Then
                    Return bln
                Else
                    Return True
                End If
            End If
        End Get
        Set(value As Boolean)
            NamedValues("REQUIRECONFIRMATION") = IIf(value, Boolean.TrueString, Boolean.FalseString)
        End Set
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
        ' The item type is fixed to EmailItem whatever the caller passes.
        MyBase.New(ParentProject, Id, ParentId, ItemType.EmailItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        ' The copy keeps the same Id and the base values passed to the constructor.
        Return New EmailItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function

End Class
