''' <summary>
''' Adapts ItemBase for a project-level item whose parent is always Guid.Empty and whose value is
''' always null or empty. The IValue and ParentId setters throw through ThrowInvalidDataEx for
''' anything else. IEnabled always reports Indeterminate and ignores writes. IsActive, CustomerId
''' and IsTemplate are stored as strings in NamedValues under uppercase keys. IsActive defaults to
''' True and IsTemplate to False when the entry is missing or unparseable, and setting CustomerId to
''' Guid.Empty removes its entry. Setting IsTemplate to True clears CustomerId first. Clone passes
''' only ParentProject, Id, ILabel, IExtraInfo and DL to the constructor.
''' </summary>
Public Class ProjectItem
    Inherits ItemBase

    ' Properties (Overrides)
    Public Overrides Property IEnabled As PreReqEvalResult
        Get
            Return PreReqEvalResult.Indeterminate
        End Get
        Set(value As PreReqEvalResult)
            ' Unable to set Project Item enabled property
        End Set
    End Property

    Public Overrides Property IValue As String
        Get
            Return mIValue
        End Get
        Set(value As String)
            If (value IsNot Nothing) Then
                If (value <> String.Empty) Then
                    ThrowInvalidDataEx("IValue")
                End If
            End If

            mIValue = value
        End Set
    End Property
    Dim mIValue As String

    Public Overrides Property ParentId As Guid
        Get
            Return mParentId
        End Get
        Set(value As Guid)
            If (value <> Guid.Empty) Then
                ThrowInvalidDataEx("ParentId")
            End If

            mParentId = value
        End Set
    End Property
    Dim mParentId As Guid


    ' Constructors
    Public Sub New(ByVal ParentProject As Project, ByVal Id As Guid, ByVal ILabel As String, ByVal IExtraInfo As String, DL As PJDAL)
        MyBase.New(ParentProject, Id, Guid.Empty, ItemType.ProjectItem, ILabel, Nothing, Nothing, -1, False, IExtraInfo, DL)
    End Sub


    ' Named values
    Public Property IsActive As Boolean
        Get
            Dim val = NamedValues("ISACTIVE")
            If (String.IsNullOrEmpty(val)) Then
                Return True
            Else
                Dim blnVal As Boolean = Nothing
                If (Boolean.TryParse(val, blnVal)) Then
                    Return blnVal
                Else
                    Return True
                End If
            End If
        End Get
        Set(value As Boolean)
            NamedValues("ISACTIVE") = CStr(IIf(value, Boolean.TrueString, Boolean.FalseString))
        End Set
    End Property

    Public Property CustomerId As Guid
        Get
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("CUSTOMERID"), "")))
        End Get
        Set(value As Guid)
            If value = Nothing Then
                NamedValues("CUSTOMERID") = Nothing
            Else
                NamedValues("CUSTOMERID") = value.ToString()
            End If
        End Set
    End Property

    ' Setting IsTemplate=TRUE clears the CustomerId
    Public Property IsTemplate As Boolean
        Get
            Dim val = NamedValues("ISTEMPLATE")
            If (String.IsNullOrEmpty(val)) Then
                Return False
            Else
                Dim blnVal As Boolean = Nothing
                If (Boolean.TryParse(val, blnVal)) Then
                    Return blnVal
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
            If (value = True AndAlso CustomerId <> Nothing) Then CustomerId = Nothing
            NamedValues("ISTEMPLATE") = CStr(IIf(value, Boolean.TrueString, Boolean.FalseString))
        End Set
    End Property

    ' Methods
    Public Overrides Function Clone() As ItemBase
        Return New ProjectItem(ParentProject, Id, ILabel, IExtraInfo, DL)
    End Function
End Class
