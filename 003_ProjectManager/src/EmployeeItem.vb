''' <summary>
''' Holds an employee reference as an integer id under the EMPLOYEEID named value, with the employee
''' name in the item's value. Zero or negative ids count as no employee, and they clear both the key
''' and the name.
''' </summary>
Public Class EmployeeItem
    Inherits ItemBase

    Public Sub UpdateEmployee(id As Integer, name As String)
        Me.EmployeeId = id
        If id <= 0 Then
            Me.IValue = Nothing
        Else
            Me.IValue = name
        End If
    End Sub

    Public Property EmployeeId As Integer
        Get
            ' A missing key becomes an empty string through Nz, and that string is passed to
            ' Extensions.ToInteger with 0 as the fallback.
            Return Extensions.ToInteger(CStr(My.Globals.Nz(NamedValues("EMPLOYEEID"), "")), 0)
        End Get
        Set(value As Integer)
            ' Zero and negative ids remove the key instead of being stored, so only positive ids
            ' are ever written.
            If value <= 0 Then
                Me.NamedValues("EMPLOYEEID") = Nothing
            Else
                Me.NamedValues("EMPLOYEEID") = value.ToString
            End If
        End Set
    End Property

    Public Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, IExtraInfo As String, DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.EmployeeItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub
    Public Overrides Function Clone() As ItemBase
        Return New EmployeeItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function
End Class
