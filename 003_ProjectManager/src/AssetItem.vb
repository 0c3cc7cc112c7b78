''' <summary>
''' Holds an asset reference on a project item. The asset id is kept as text under the ASSETID named
''' value, and the item's value holds the display name. Passing an empty id to UpdateAsset clears
''' both.
''' </summary>
Public Class AssetItem
    Inherits ItemBase

    Public Sub UpdateAsset(id As Guid, name As String)
        Me.AssetId = id
        If id = Guid.Empty Then
            Me.IValue = Nothing
        Else
            Me.IValue = name
        End If
    End Sub

    Public Property AssetId As Guid
        Get
            ' Nz turns a missing entry into an empty string, and StringToGuid turns empty or
            ' unparsable text into Guid.Empty, so this getter does not throw.
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("ASSETID"), "")))
        End Get
        Set(value As Guid)
            If value = Guid.Empty Then
                Me.NamedValues("ASSETID") = Nothing
            Else
                Me.NamedValues("ASSETID") = value.ToString
            End If
        End Set
    End Property

    Public Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, IExtraInfo As String, DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.AssetItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub
    Public Overrides Function Clone() As ItemBase
        Return New AssetItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function
End Class
