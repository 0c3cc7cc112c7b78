Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.InteropServices
''' <summary>
''' These three ids are the control's COM identity. Hosts that are already registered look it up by
''' these values, so they must not change.
''' </summary>
<ComClass(ProjectManagerControl.ClassId, ProjectManagerControl.InterfaceId, ProjectManagerControl.EventsId)>
Public Class ProjectManagerControl

    Public Const ClassId As String = "7D4F65EA-E8AE-4086-BA62-4B0CC5F3CCE0"
    Public Const InterfaceId As String = "9EB2910B-449A-46D8-96A1-680BC9C90E4F"
    Public Const EventsId As String = "F1E19E44-6641-4731-9A2A-AFDBA91A27E6"

    ' Interop Forms Toolkit: InteropUserControl version: 2.0.4
    ' Interop UserControl Template Version : 2.8.2 (8-bit)
#Region " Interop Forms Toolkit generated code "

#Region " UserControl Events and Delegates "

	Public Event Click()
	Public Event DblClick()

#Region " Interop Forms Toolkit Comment "
	' Interop Forms Toolkit substitutes the following method for the default .NET ActiveX Control Event. You are encouraged
	' to call these methods the same way UserControls do automatically by default when overriding these methods. If you 
	' choose to not call the base class's method, your control's behavior will be altered and it possibly will not work 
	' properly.
#End Region
	Friend Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
		RaiseEvent Click()
	End Sub

#Region " Interop Forms Toolkit Comment "
	' Interop Forms Toolkit substitutes the following method for the default .NET ActiveX Control Event. You are encouraged
	' to call these methods the same way UserControls do automatically by default when overriding these methods. If you 
	' choose to not call the base class's method, your control's behavior will be altered and it possibly will not work 
	' properly.
#End Region
	Friend Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
		RaiseEvent DblClick()
	End Sub

#End Region

#Region " Interop Forms Toolkit Messaging "

    Friend Delegate Sub InteropUserControl_MessageReceivedEventHandler(ByVal msgId As Guid, ByVal msg As String)

	Friend Event InteropUserControl_MessageReceived As InteropUserControl_MessageReceivedEventHandler

	Friend Sub InteropUserControl_SendMsg(ByVal msgType As Integer, ByVal msgId As Guid, ByVal msg As String)
		' The Guid is sent as a string so that COM hosts can receive it.
		RaiseEvent SendMsg(msgType, msgId.ToString, msg)
	End Sub

	Friend Sub InteropUserControl_DebugMsg(ByVal msg As String)
	End Sub

	Friend Sub InteropUserControl_ErrorMsg(ByVal msg As String)
		RaiseEvent ErrorMsg(msg)
	End Sub

    Public Event SendMsg(ByVal msgType As Integer, ByVal msgId As String, ByVal msg As String)
    Public Event DebugMsg(ByVal msg As String)
    Public Event ErrorMsg(ByVal msg As String)

#End Region

#End Region

#Region " DO NOT MODIFY: Interop Forms Toolkit generated code "

    Friend Event OpenProject(projectId As Guid)
    Friend Event NewProject(projectId As Guid, customerId As Guid)

#End Region

    'Ctrl Specific
    Friend Event EditModeChanged()

    Private MyEditMode As FormEditMode = FormEditMode.DataEntry
    Private MyPermission As FormPermission = FormPermission.DataEntry
    Private MyLinkedCustomerId As Guid = Nothing
    Private MyOpenProjectId As Guid = Nothing

    Private MyIsModified As Boolean = False
    Private MyProjectName As String = String.Empty

    ' --- Data Definitions ---
#Region "Data Access Properties"

    Private _DL As PJDAL = Nothing
    Friend ReadOnly Property DL As PJDAL
        Get
            ' Built once, on first use, and then cached. Changing either connection string
            ' afterwards does not rebuild it. If neither string is set, this returns Nothing, and
            ' the next access tries again.
            If _DL Is Nothing Then
                ' The OLE DB string wins when both are set. The ODBC string is converted so that
                ' both paths use the same SQLOLEDB database type.
                If Len(OLEDBConnectionString) > 0 Then
                    Dim D As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQLOLEDB, OLEDBConnectionString)
                    _DL = New PJDAL(D)
                ElseIf Len(ODBCConnectionString) > 0 Then
                    Dim OLEDBConnString As String = MiroRia.Data.Database.SQLServer_ODBC_to_OLEDB(ODBCConnectionString)
                    Dim D As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQLOLEDB, OLEDBConnString)
                    _DL = New PJDAL(D)
                End If

            End If
            Return _DL
        End Get
    End Property
#End Region

	Public Shadows Property Visible() As Boolean
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal value As Boolean)
			MyBase.Visible = value
		End Set
	End Property

	Public Shadows Property Enabled() As Boolean
		Get
			Return MyBase.Enabled
		End Get
		Set(ByVal value As Boolean)
			MyBase.Enabled = value
		End Set
	End Property

	Public Property ForegroundColor() As Integer
		Get
			' The color is passed to COM as an OLE color integer and converted on the way back.
			Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
		End Get
		Set(ByVal value As Integer)
			MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
		End Set
	End Property

	Public Property BackgroundColor() As Integer
		Get
			Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
		End Get
		Set(ByVal value As Integer)
			MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
		End Set
	End Property

	Public Overrides Property BackgroundImage() As System.Drawing.Image
		Get
			' This always returns Nothing, and any image that is set is discarded.
			Return Nothing
		End Get
		Set(ByVal value As System.Drawing.Image)
			If value IsNot Nothing Then
				InteropUserControl_ErrorMsg("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.")
			End If
			MyBase.BackgroundImage = Nothing
		End Set
	End Property

    Public Property ODBCConnectionString As String
        Get
            Return MyODBCConnectionString
        End Get
        Set(value As String)
            MyODBCConnectionString = value
        End Set
    End Property

    Public Property OLEDBConnectionString As String
        Get
            Return MyOLEDBConnectionString
        End Get
        Set(value As String)
            MyOLEDBConnectionString = value
        End Set
    End Property

    Public Property IsModified As Boolean
        Get
            Return MyIsModified
        End Get
        Set(value As Boolean)
            MyIsModified = value
        End Set
    End Property

    Public Property ProjectName As String
        Get
            Return MyProjectName
        End Get
        Set(value As String)
            MyProjectName = value
        End Set
    End Property

    Public Property Permission As Integer
        Get
            Return CInt(MyPermission)
        End Get
        Set(value As Integer)
            ' The value is cast without checking, so an integer outside the enum is stored as it
            ' is.
            MyPermission = CType(value, FormPermission)
        End Set
    End Property

    Public Property EditMode As Integer
        Get
            Return CInt(MyEditMode)
        End Get
        Set(ByVal value As Integer)
            MyEditMode = CType(value, FormEditMode)
            ' The edit mode is capped at the permission by comparing the two enums' numeric
            ' values, so both enums must stay ordered from least to most access. Permission must
            ' be set before EditMode, because changing Permission later does not re-cap an edit
            ' mode that is already set.
            If MyEditMode > MyPermission Then
                MyEditMode = CType(MyPermission, FormEditMode)
            End If
            ' Raised on every set, even when the value is unchanged or was just capped.
            RaiseEvent EditModeChanged()
        End Set
    End Property

    Private MyODBCConnectionString As String
    Private MyOLEDBConnectionString As String

    Public WriteOnly Property ReceiveMsg(ByVal msgId As String) As String
        Set(ByVal value As String)
            Dim messageGuid As Guid = My.Globals.StringToGuid(msgId)
            ' A message whose id comes back as an empty Guid is dropped, and no event is raised.
            If messageGuid <> Nothing Then
                RaiseEvent InteropUserControl_MessageReceived(messageGuid, value)
            End If
        End Set
    End Property
    Friend Property LinkedCustomerId As Guid
        Get
            Return MyLinkedCustomerId
        End Get
        Set(ByVal value As Guid)
            MyLinkedCustomerId = value
        End Set
    End Property

    Public Property LinkedCustomerIdString As String
		Get
            Return LinkedCustomerId.ToString
        End Get
        Set(ByVal value As String)
            LinkedCustomerId = My.Globals.StringToGuid(value)
        End Set
    End Property

    Public Property OpenProjectId As String
        Get
            Return MyOpenProjectId.ToString
        End Get
        Set(ByVal value As String)
            MyOpenProjectId = My.Globals.StringToGuid(value)
            ' OpenProject is raised on every set, even for the same or an empty id.
            RaiseEvent OpenProject(MyOpenProjectId)
        End Set
    End Property
    Public WriteOnly Property ReplaceProjectId As String
        Set(value As String)
            ' This changes the current id without raising OpenProject, so nothing reloads.
            MyOpenProjectId = My.Globals.StringToGuid(value)
        End Set
    End Property

    Public WriteOnly Property CreateNewProjectId(customerId As String) As String
        Set(value As String)
            ' The project id and the customer are both stored before the event is raised, so
            ' handlers can read either through the properties.
            MyOpenProjectId = My.Globals.StringToGuid(value)
            LinkedCustomerIdString = customerId
            RaiseEvent NewProject(MyOpenProjectId, LinkedCustomerId)
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    Public Sub New()
        ' This call is required for the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.OnCreateControl()
    End Sub

#Region " DO NOT MODIFY: Interop Forms Toolkit generated code "

	<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)>
	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

		Const WM_SETFOCUS As Integer = 7
		Const WM_PARENTNOTIFY As Integer = 528
		Const WM_DESTROY As Integer = 2
		Const WM_LBUTTONDOWN As Integer = 513
		Const WM_LBUTTONUP As Integer = 516

		' A hosted control gets no normal Enter from its container, so one is raised when the
		' window gains focus.
		If (m.Msg = WM_SETFOCUS) Then
			MyBase.OnEnter(New EventArgs)
		ElseIf ((m.Msg = WM_PARENTNOTIFY) AndAlso ((m.WParam.ToInt32 = WM_LBUTTONDOWN) Or (m.WParam.ToInt32 = WM_LBUTTONUP))) Then
			If Me.ContainsFocus = False Then
				MyBase.OnEnter(New EventArgs)
			End If
		ElseIf m.Msg = WM_DESTROY Then
			' The host destroying the window disposes the control. The guard stops a second
			' dispose when one is already running or done.
			If Me.IsDisposed = False AndAlso Me.Disposing = False Then
				RaiseEvent DebugMsg("Me.Dispose")
				MyBase.Dispose()
			End If
		End If

		' The base handler runs for every message, including those handled above.
		MyBase.WndProc(m)

	End Sub

	Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
		' Every child added to the control gets ValidationHandler, so leaving the whole control
		' can be detected.
		ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
	End Sub

	Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
		' Leave and validation run only when focus has left this control and all of its children,
		' not when focus moves between them.
		If Me.ContainsFocus = False Then
			MyBase.OnLeave(e)

			If Me.CausesValidation Then
				Dim args As New System.ComponentModel.CancelEventArgs
				MyBase.OnValidating(args)

				' If validation is cancelled, focus goes back to the active child and Validated is
				' not raised.
				If args.Cancel = True AndAlso Me.ActiveControl IsNot Nothing Then
					Me.ActiveControl.Focus()
				Else
					MyBase.OnValidated(e)
				End If
			End If
		End If
	End Sub

#End Region

#Region " COM Registration "

	' This function is called when your assembly is being registered for COM Interop
	' It is also executed by regsvr32.exe when you use the exported DLLRegisterServer function the NetComRegAsm Post
	' Build Event uses regsvr32 to register your assembly
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	<ComRegisterFunction()> _
	Private Shared Sub Register(ByVal t As Type)
		ComRegistration.RegisterControl(t)
	End Sub

	' This function is called when your assembly is being unregistered for COM Interop
	' It is also executed by regsvr32.exe when you use the exported DLLUnregisterServer function the NetComRegAsm Post
	' Build Event uses regsvr32 to un-register your assembly
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	<ComUnregisterFunction()> _
	Private Shared Sub Unregister(ByVal t As Type)
		ComRegistration.UnregisterControl(t)
	End Sub
#End Region

End Class
