Namespace ObraVan

    Partial Class ObraVanInfo

        ''' <summary>
        ''' The QuickBooks Online sign-in form, owned by the front end's window.
        ''' </summary>
        Private Sub ShowQboAuthorization(ByVal pAccessHWnd As Integer)
            Using frm As New frmQBOAuthEx(Me)
                frm.ShowDialog(New Utilities.HWndToIWin32Window(pAccessHWnd))
            End Using
        End Sub

    End Class

End Namespace
