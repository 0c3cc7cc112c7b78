''' <summary>
''' Helpers that the Interop Forms Toolkit's control template calls: OLE colour conversion for the
''' colour properties a COM host reads and sets, and the focus handling of a control hosted as
''' ActiveX.
''' </summary>
Friend Module ActiveXControlHelpers

    ''' <summary>A COM host passes colours as OLE colours (BGR integers or system colour ids).</summary>
    Friend Function GetOleColorFromColor(ByVal inColor As Color) As Integer
        Return ColorTranslator.ToOle(inColor)
    End Function

    Friend Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        Return ColorTranslator.FromOle(oleColor)
    End Function

    ''' <summary>
    ''' When the control itself loses focus to one of its own children nothing is done; when focus is
    ''' still inside but no child is active, the first child in tab order takes it.
    ''' </summary>
    Friend Sub HandleFocus(ByVal f As UserControl)
        If f.ContainsFocus AndAlso f.ActiveControl Is Nothing Then
            f.SelectNextControl(Nothing, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Hooks the handler to LostFocus of the control and of every control inside it, also of those
    ''' added later, so that the owner learns when focus leaves any of them.
    ''' </summary>
    Friend Sub WireUpHandlers(ByVal ctl As Control, ByVal handler As EventHandler)
        If ctl Is Nothing Then Return
        AddHandler ctl.LostFocus, handler
        AddHandler ctl.ControlAdded, Sub(sender As Object, e As ControlEventArgs) WireUpHandlers(e.Control, handler)
        For Each child As Control In ctl.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

End Module
