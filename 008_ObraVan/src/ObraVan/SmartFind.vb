' COM entry points that open mapping and location dialogs, plus a check of whether a customer's
' service address resolves through the Bing location lookup. Each Show method creates its form
' inside Using, shows it modally and returns the DialogResult as an Integer. On any exception it
' shows the exception text in a message box and returns 0. The route-map and job-map methods make
' the caller's window, passed as an Integer handle, the dialog's owner.
Namespace ObraVan

<System.Runtime.InteropServices.Guid("469D09CF-2093-467a-93A9-964FCDF70ED2")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("ObraVan.SmartFind")> _
Public Class SmartFind
    Implements ISmartFind

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function IsBingGoodConfidence(pCustomerGuid As String) As Boolean Implements ISmartFind.IsBingGoodConfidence
        ' A result equal to Guid.Empty (Nothing) is treated as invalid and raises an exception;
        ' unlike the Show methods, this function lets exceptions reach the COM caller.
        Dim customer_guid As Guid = My.MyExtensions.StringToGuid(pCustomerGuid)
        If customer_guid = Nothing Then
            Throw New Exception(String.Format("Invalid Customer Id string: '{0}'", pCustomerGuid))
        End If
        Dim customer As New DataClasses.Customer(customer_guid)
        Dim lookup As New BingLocation(New BingCustomerAddress(customer.ServiceAddress), False)
        ' The lookup result is Nothing when the address cannot be resolved to a location, which
        ' makes the answer False.
        If lookup(Nothing) Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Public Function ShowSmartFind(pOdbcConnectionString As String, pCustomerGuid As String) As Integer Implements ISmartFind.ShowSmartFind
        Dim ReturnVal As Integer

        Try
            Using dialog As New frmSmartFind(pOdbcConnectionString, pCustomerGuid)
                ' ShowDialog returns a DialogResult, which is stored as its Integer value; Using
                ' disposes the form after it closes.
                ReturnVal = dialog.ShowDialog
            End Using
        Catch ex As Exception
            ' ReturnVal is still 0 here, which equals DialogResult.None, so the caller can tell
            ' that the dialog did not complete.
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return ReturnVal
    End Function

    Public Function ShowSmartFindBing(pCustomerGuid As String) As Integer Implements ISmartFind.ShowSmartFindBing
        Dim ReturnVal As Integer

        Try
            Using dialog As New frmSmartFindBingAjax(pCustomerGuid)
                ReturnVal = dialog.ShowDialog
            End Using
        Catch ex As Exception
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return ReturnVal
    End Function

    Public Function ShowRouteMap(pAccessHWnd As Integer, userId As Integer, pCustomerIds As String) As Integer Implements ISmartFind.ShowRouteMap
        Dim ReturnVal As Integer

        Try
            ' Wraps the caller's raw window handle so the dialog opens as a modal child of that
            ' window.
            Dim HWndWrapper As New Utilities.HWndToIWin32Window(New IntPtr(pAccessHWnd))
            Using dialog As New frmRouteMap(userId, pCustomerIds)
                ReturnVal = dialog.ShowDialog(HWndWrapper)
            End Using
        Catch ex As Exception
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return ReturnVal
    End Function

    Public Function ShowRouteMapEx(pAccessHWnd As Integer, ByRef mapData() As String) As Integer Implements ISmartFind.ShowRouteMapEx
        Dim ReturnVal As Integer

        Try
            Dim HWndWrapper As New Utilities.HWndToIWin32Window(New IntPtr(pAccessHWnd))
            ' The ByRef array is handed straight to the form, which works from its contents
            ' instead of a user id and customer list.
            Using dialog As New frmRouteMap(mapData)
                ReturnVal = dialog.ShowDialog(HWndWrapper)
            End Using
        Catch ex As Exception
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return ReturnVal
    End Function

    Public Function ShowJobBingMap(pAccessHWnd As Integer, userId As Integer, pCustomerGuid As String) As Integer Implements ISmartFind.ShowJobBingMap
        Dim ReturnVal As Integer

        Try
            Dim HWndWrapper As New Utilities.HWndToIWin32Window(New IntPtr(pAccessHWnd))
            ' The raw handle is also passed to the form itself, as well as being used as the
            ' owner.
            Using dialog As New frmJobStaticBing(pAccessHWnd, userId, pCustomerGuid)
                ReturnVal = dialog.ShowDialog(HWndWrapper)
            End Using
        Catch ex As Exception
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return ReturnVal
    End Function

End Class

End Namespace
