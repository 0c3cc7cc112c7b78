Imports ObraVan.ObraVan

''' <summary>
''' SSFonts, ColorEnums, SSEncryption, SSUserPermissions and the custom controls.
''' </summary>
Public Class UtilityJobsTests

    ''' <summary>
    ''' The list must hold the installed family names in the same order that InstalledFontCollection
    ''' gives them, because Assert.Equal compares the two sequences element by element after the
    ''' split on ';'.
    ''' </summary>
    <Fact>
    Public Sub SSFonts_ListsTheInstalledFamiliesSeparatedBySemicolons()
        Dim fonts As Object = CreateObject("ObraVan.SSFonts")
        Dim list = CStr(fonts.FontListForComboBox())
        Dim installed = New System.Drawing.Text.InstalledFontCollection().Families.Select(Function(f) f.Name)
        Assert.Equal(installed, list.Split(";"c))
    End Sub

    ''' <summary>
    ''' SetColorScheme updates the instance's MenuColor and FormColor and also the shared
    ''' ColorEnums.MenuColors, and both are checked after each switch.
    ''' </summary>
    <Fact>
    Public Sub ColorEnums_SetColorSchemeSwitchesTheMenuAndFormColours()
        Dim c As Object = CreateObject("ObraVan.ColorEnums")
        c.SetColorScheme(ColorSchemesEnum.LightBlue)
        ' BackColor1 comes back as a Win32 colour integer, which makes it simple to compare
        ' against the other scheme and the shared value.
        Dim lightBlue = CInt(c.MenuColor.BackColor1)
        Assert.Equal(CInt(c.GetMenuColor(ColorSchemesEnum.LightBlue).BackColor1), lightBlue)
        ' FromWin32 turns the integer into a Color so it can be compared with the shared
        ' MenuColors entry, which holds a Color.
        Assert.Equal(System.Drawing.ColorTranslator.FromWin32(lightBlue), ColorEnums.MenuColors.BackColor1)

        c.SetColorScheme(ColorSchemesEnum.DarkGreen)
        Assert.NotEqual(lightBlue, CInt(c.MenuColor.BackColor1))
        Assert.Equal(CInt(c.GetFormColor(ColorSchemesEnum.DarkGreen).HeaderColor1), CInt(c.FormColor.HeaderColor1))
        ' Every scheme has its own colours.
        Dim all = [Enum].GetValues(GetType(ColorSchemesEnum)).Cast(Of ColorSchemesEnum)().Select(Function(s) CInt(c.GetMenuColor(s).BackColor1))
        ' Distinct drops repeated integers, so the two counts match only when no two schemes share
        ' a menu back colour.
        Assert.Equal(all.Count(), all.Distinct().Count())
    End Sub

    <Fact>
    Public Sub SSEncryption_DecryptsWhatItEncrypts()
        Dim e As Object = CreateObject("ObraVan.SSEncryption")
        Dim secret = CStr(e.Encrypt("customer secret"))
        ' Encrypt must change the text; the round trip below then proves that Decrypt restores it.
        Assert.NotEqual("customer secret", secret)
        Assert.Equal("customer secret", CStr(e.Decrypt(secret)))
        ' Encrypt uses key 1.
        Assert.Equal("customer secret", CStr(e.DecryptEx(secret, 1)))
        ' EncryptEx and DecryptEx round-trip when both are given the same key, here 7.
        Assert.Equal("abc", CStr(e.DecryptEx(e.EncryptEx("abc", 7), 7)))
    End Sub

    <Fact>
    Public Sub SSUserPermissions_SetsAndClearsSingleFlags()
        Dim p As Object = CreateObject("ObraVan.SSUserPermissions")
        ' 5 is binary 101, so flags 0 and 2 are set and flag 1 is clear; the index of
        ' HasPermission02 is a bit position.
        p.Permissions02 = 5
        Assert.False(CBool(p.HasPermission02(1)))
        Assert.True(CBool(p.HasPermission02(2)))
        ' Setting bit 1 on 101 gives 111, which is 7.
        p.HasPermission02(1) = True
        Assert.Equal(7, CInt(p.Permissions02))
        ' Clearing a flag in Permissions03, which this test never set, leaves the value at 0.
        p.HasPermission03(3) = False
        Assert.Equal(0, CInt(p.Permissions03))
        ' Clearing bit 0 of 111 leaves 110, which is 6.
        p.HasPermission02(0) = False
        Assert.Equal(6, CInt(p.Permissions02))
    End Sub

    ''' <summary>
    ''' ToggleButton's OnClick is protected, so this subclass exposes it as Click; the base
    ''' constructor is given a small 4x4 bitmap.
    ''' </summary>
    Private Class ClickableToggle
        Inherits CustomControls.ToggleButton
        Public Sub New()
            MyBase.New(New System.Drawing.Bitmap(4, 4))
        End Sub
        Public Sub Click()
            OnClick(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub ToggleButtonGroup_KeepsOneButtonToggled()
        Dim group As New CustomControls.ToggleButtonGroup
        Dim a As New ClickableToggle, b As New ClickableToggle
        group.Add(a)
        group.Add(b)
        Dim changes = 0
        AddHandler group.SelectedIndexChanged, Sub(s, e) changes += 1

        a.Click()
        b.Click()
        ' A second click on b, which is already toggled, keeps the selection at 1 and raises no
        ' further SelectedIndexChanged, so only two changes are counted.
        b.Click()
        Assert.Equal(1, group.SelectedIndex)
        Assert.False(a.Toggled)
        Assert.True(b.Toggled)
        Assert.Equal(2, changes)
        ' The toggled button is shown with a FixedSingle border.
        Assert.Equal(Windows.Forms.BorderStyle.FixedSingle, b.BorderStyle)
    End Sub
End Class

''' <summary>
''' SSPrintDialog: the print dialog is modal; here a timer cancels it the way a user would.
''' </summary>
Public Class PrintDialogTests
    <Fact>
    Public Sub Show_Cancelled_ReturnsFalseAndKeepsTheDefaults()
        Dim dlg As Object = CreateObject("ObraVan.SSPrintDialog")
        Dim shown As String = Nothing
        ' Cancels the dialog from another thread once it is up (the modal form; other tests' windows may
        ' still be open).
        Dim watcher As New Threading.Thread(
            Sub()
                ' The watcher gives up after 30 seconds, checking every 200 ms for the most
                ' recently opened modal form.
                Dim until = Date.Now.AddSeconds(30)
                Do While shown Is Nothing AndAlso Date.Now < until
                    Threading.Thread.Sleep(200)
                    Dim f = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().LastOrDefault(Function(x) x.Modal)
                    If f IsNot Nothing Then
                        shown = f.Text
                        ' BeginInvoke runs the assignment on the thread that owns the form;
                        ' setting DialogResult on a modal form closes it as Cancel would.
                        f.BeginInvoke(Sub() f.DialogResult = Windows.Forms.DialogResult.Cancel)
                    End If
                Loop
            End Sub) With {.IsBackground = True}
        watcher.Start()
        ' Show blocks until the watcher closes the dialog; a cancelled dialog makes it return
        ' False.
        Assert.False(CBool(dlg.Show()))
        Assert.NotNull(shown)
        ' After a cancel, PrinterName stays empty and Copies stays at 1.
        Assert.Equal("", CStr(dlg.PrinterName))
        Assert.Equal(1, CInt(dlg.Copies))
    End Sub
End Class
