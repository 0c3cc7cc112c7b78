''' <summary>
''' Abstract base for the items of a project, holding an identity, parent link, label, value, sort
''' order, enabled state and a bag of named extra values. Setters validate their input and report
''' real changes both through the item's own events and to the parent Project when one is attached.
''' Refresh and Save move the same fields through the PJDAL data layer, reducing the three-valued
''' enabled state to a single flag. Shared helpers map item types to display strings and back.
''' </summary>
Public MustInherit Class ItemBase

    ''' <summary>
    ''' Stays Nothing until IExtraInfo is assigned or NamedValues is first read, which then creates
    ''' it.
    ''' </summary>
    Private mNamedValues As NameValuePairs = Nothing

    Public Property IExtraInfo() As String
        Get
            ' Reading goes through NamedValues, so an item whose extra info was never set yields
            ' the storage string of a collection built from Nothing rather than failing.
            Return Me.NamedValues.StorageString
        End Get
        Set(value As String)
            mNamedValues = Nothing
            ' Each assignment replaces the whole collection by parsing the given storage string;
            ' earlier pairs are not merged.
            mNamedValues = New NameValuePairs(value)
        End Set
    End Property

    Protected ReadOnly Property NamedValues() As NameValuePairs
        Get
            If mNamedValues Is Nothing Then mNamedValues = New NameValuePairs(Nothing)
            Return mNamedValues
        End Get
    End Property

    Public MustOverride Function Clone() As ItemBase

    Private _ParentProject As Project = Nothing
    Public Property ParentProject() As Project
        Get
            Return _ParentProject
        End Get
        Set(value As Project)
            _ParentProject = value
        End Set
    End Property

    Private mILabel As String
    Private mParentId As Guid
    Private mId As Guid
    Private mIValue As String
    ''' <summary>
    ''' Starts as Indeterminate, so a constructor argument of Indeterminate raises nothing, while
    ''' any other value counts as a change and fires EnabledChanged.
    ''' </summary>
    Private mIEnabled As PreReqEvalResult = PreReqEvalResult.Indeterminate

    Public Delegate Sub EnabledChangedEventHandler(enabled As PreReqEvalResult)
    Public Event EnabledChanged As EnabledChangedEventHandler

    Private _DL As PJDAL = Nothing
    Public Property DL() As PJDAL
        Get
            Return _DL
        End Get
        Set(value As PJDAL)
            _DL = value
        End Set
    End Property

    Private _IType As ItemType
    Public Overridable Property IType() As ItemType
        Get
            Return _IType
        End Get
        Set(value As ItemType)
            _IType = value
        End Set
    End Property

    Private _ISort As Integer
    Public Overridable Property ISort() As Integer
        Get
            Return _ISort
        End Get
        Set(value As Integer)
            _ISort = value
        End Set
    End Property

    Private _IReqOr As Boolean
    Public Overridable Property IReqOr() As Boolean
        Get
            Return _IReqOr
        End Get
        Set(value As Boolean)
            _IReqOr = value
        End Set
    End Property

    Public Delegate Sub ValueChangedEventHandler()
    Public Event ValueChanged As ValueChangedEventHandler

    ''' <summary>
    ''' Without a parent project nothing happens at all, not even the local ValueChanged event.
    ''' </summary>
    Protected Overridable Sub NotifyOtherPropertyChanged()
        If ParentProject IsNot Nothing Then
            ParentProject.NotifyOtherPropertyChanged(Me)
            RaiseEvent ValueChanged()
        End If
    End Sub

    Public Property Id() As Guid
        Get
            Return mId
        End Get
        Set(value As Guid)
            ' Comparing a Guid with Nothing tests for Guid.Empty, so an all-empty identifier is
            ' rejected.
            If value = Nothing Then Call ThrowInvalidDataEx("Id")
            mId = value
        End Set
    End Property

    Public Overridable Property ParentId() As Guid
        Get
            Return mParentId
        End Get
        Set(value As Guid)
            If value = Nothing Then Call ThrowInvalidDataEx("ParentId")
            mParentId = value
        End Set
    End Property

    Public Property ILabel() As String
        Get
            Return mILabel
        End Get
        Set(value As String)
            If value Is Nothing Then Call ThrowInvalidDataEx("ILabel")
            ' Whitespace-only labels are rejected, and the length limit applies after trimming: "
            ' abc  " is stored as "abc", 255 trimmed characters pass, 256 throw.
            If value.Trim = String.Empty Then Call ThrowInvalidDataEx("ILabel")
            If value.Trim.Length > 255 Then Call ThrowInvalidDataEx("ILabel")
            mILabel = value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Asks the parent project to evaluate prerequisites on demand, unlike IEnabled, which returns
    ''' the stored state.
    ''' </summary>
    Public Overridable ReadOnly Property IEnabledCalculated() As PreReqEvalResult
        Get
            If ParentProject Is Nothing Then Return PreReqEvalResult.Indeterminate
            Return ParentProject.ItemIsEnabled(Me)
        End Get
    End Property

    Public Overridable Property IEnabled() As PreReqEvalResult
        Get
            Return Me.mIEnabled
        End Get
        Set(value As PreReqEvalResult)
            ' Events fire only on a real change; the local event is raised before the parent is
            ' told.
            Dim changed As Boolean = (Me.mIEnabled <> value)
            Me.mIEnabled = value
            If changed Then
                RaiseEvent EnabledChanged(Me.mIEnabled)
                If ParentProject IsNot Nothing Then ParentProject.NotifyItemIEnabledChanged(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Base items never report being ready to trigger; subclasses with trigger behavior override
    ''' these two members.
    ''' </summary>
    Public Overridable ReadOnly Property IsTriggerReady() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Property HasBeenTriggered() As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overridable Property IValue() As String
        Get
            Return Me.mIValue
        End Get
        Set(value As String)
            ' The VB string operator treats Nothing and "" as equal, so replacing Nothing with ""
            ' is not a change. The parent is notified before the local event, the reverse of
            ' IEnabled.
            Dim changed As Boolean = (value <> Me.mIValue)
            Me.mIValue = value
            If changed Then
                If ParentProject IsNot Nothing Then ParentProject.NotifyItemValueChanged(Me)
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every argument goes through the validating setters, so bad data throws here. ParentProject
    ''' is set first, so the IValue and IEnabled assignments already notify that project during
    ''' construction.
    ''' </summary>
    Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, IType As ItemType, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, IExtraInfo As String, DL As PJDAL)
        Me.ParentProject = ParentProject
        Me.Id = Id
        Me.ParentId = ParentId
        Me.IType = IType
        Me.ILabel = ILabel
        Me.IValue = IValue
        Me.ISort = ISort
        Me.IEnabled = IEnabled
        Me.IReqOr = IReqOr
        Me.IExtraInfo = IExtraInfo
        Me.DL = DL
    End Sub

    ''' <summary>
    ''' Copies every field except DL; because the destination setters run, the destination raises
    ''' its change events and notifies its parent.
    ''' </summary>
    Public Shared Sub Copy(srcItem As ItemBase, destItem As ItemBase)
        destItem.ParentProject = srcItem.ParentProject
        destItem.Id = srcItem.Id
        destItem.ParentId = srcItem.ParentId
        destItem.IType = srcItem.IType
        destItem.ILabel = srcItem.ILabel
        destItem.IValue = srcItem.IValue
        destItem.ISort = srcItem.ISort
        destItem.IEnabled = srcItem.IEnabled
        destItem.IReqOr = srcItem.IReqOr
        destItem.IExtraInfo = srcItem.IExtraInfo
    End Sub

    Public Sub Refresh()
        Dim tmpEnabledIsIndet As Boolean = False

        ' The enabled state is exchanged as a flag meaning indeterminate, not as the full
        ' enumeration.
        DL.RefreshItem(Me.Id, Me.ParentId, Me.IType, Me.ILabel, Me.IValue, Me.ISort, tmpEnabledIsIndet, Me.IReqOr, Me.IExtraInfo)

        ' True maps to Indeterminate and False to PRFalse, so no other state is ever restored
        ' here.
        Me.IEnabled = CType(IIf(tmpEnabledIsIndet = True, PreReqEvalResult.Indeterminate, PreReqEvalResult.PRFalse), PreReqEvalResult)
    End Sub

    Public Sub Save()
        ' Any state other than PRFalse is written as True, so after Save then Refresh a PRTrue
        ' item comes back Indeterminate.
        DL.InsertUpdateItem(Me.Id, Me.ParentId, Me.IType, Me.ILabel, Me.IValue, Me.ISort, (Me.IEnabled <> PreReqEvalResult.PRFalse), Me.IReqOr, Me.IExtraInfo)
    End Sub

    ''' <summary>
    ''' Always throws; callers use Call so the check reads as a statement.
    ''' </summary>
    Protected Sub ThrowInvalidDataEx(ByVal paramName As String)
        Throw New ArgumentException("Invalid parameter value.", paramName)
    End Sub

    ''' <summary>
    ''' Inverse of ItemStringToItemType; a type without a case throws NotImplementedException.
    ''' </summary>
    Public Shared Function ItemTypeToItemString(iType As ItemType) As String
        Select Case iType
            Case ItemType.ProjectItem : Return "Project"
            Case ItemType.PhaseItem : Return "Phase"
            Case ItemType.DateItem : Return "Date"
            Case ItemType.TextItem : Return "Text"
            Case ItemType.ChoiceItem : Return "Choice"
            Case ItemType.CheckItem : Return "Checkmark"
            Case ItemType.LinkItem : Return "Link"
            Case ItemType.JobItem : Return "Job"
            Case ItemType.LocationItem : Return "Location"
            Case ItemType.CustomerItem : Return "Customer"
            Case ItemType.AssetItem : Return "Asset"
            Case ItemType.EmployeeItem : Return "Employee"
            Case ItemType.EmailItem : Return "Email"

            Case Else : Throw New NotImplementedException("Unknown Item Type.")
        End Select
    End Function

    Public Shared Function ItemStringToItemType(iString As String) As ItemType
        ' Matching is on the exact strings below, so "Checkmark" rather than "Check", and any
        ' other text throws.
        Select Case iString
            Case "Project" : Return ItemType.ProjectItem
            Case "Phase" : Return ItemType.PhaseItem
            Case "Date" : Return ItemType.DateItem
            Case "Text" : Return ItemType.TextItem
            Case "Choice" : Return ItemType.ChoiceItem
            Case "Checkmark" : Return ItemType.CheckItem
            Case "Link" : Return ItemType.LinkItem
            Case "Job" : Return ItemType.JobItem
            Case "Location" : Return ItemType.LocationItem
            Case "Customer" : Return ItemType.CustomerItem
            Case "Asset" : Return ItemType.AssetItem
            Case "Employee" : Return ItemType.EmployeeItem
            Case "Email" : Return ItemType.EmailItem
            Case Else : Throw New NotImplementedException("Unknown Item String.")
        End Select
    End Function

    ''' <summary>
    ''' Every type string except Project and Phase, in an order that differs from the mappings
    ''' above.
    ''' </summary>
    Public Shared Function DataItemStringArray() As String()
        Return New String() {"Text", "Date", "Choice", "Checkmark", "Link", "Job", "Location", "Customer", "Asset", "Employee", "Email"}
    End Function

End Class
