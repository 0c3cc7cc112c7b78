''' <summary>
''' Holds a customer reference on a project item. The id is kept as text under the CUSTOMERID named
''' value, and the item's value holds the customer name. UpdateCustomer with Guid.Empty clears both,
''' so no name is left without an id.
''' </summary>
Public Class CustomerItem
    Inherits ItemBase

    Public Sub UpdateCustomer(id As Guid, name As String)
        Me.CustomerId = id
        If id = Guid.Empty Then
            Me.IValue = Nothing
        Else
            Me.IValue = name
        End If
    End Sub

    Public Property CustomerId As Guid
        Get
            ' A missing key or malformed text reads back as Guid.Empty, because Nz supplies an
            ' empty string and StringToGuid catches parse failures.
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("CUSTOMERID"), "")))
        End Get
        Set(value As Guid)
            If value = Guid.Empty Then
                Me.NamedValues("CUSTOMERID") = Nothing
            Else
                Me.NamedValues("CUSTOMERID") = value.ToString
            End If
        End Set
    End Property
    Public Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, IExtraInfo As String, DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.CustomerItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New CustomerItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function
End Class
