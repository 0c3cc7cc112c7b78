Imports System.Drawing

Namespace ObraVan
''' <summary>
''' One menu colour set and one form colour set per ColorSchemesEnum value, as Win32 colour values
''' (ColorEnums hands them to COM callers and converts them back with ColorTranslator.FromWin32).
''' Each set is built from the scheme's main colour and the text colour that reads on it.
''' </summary>
Friend Module ColorSchemes
    ''' <summary>
    ''' Each menu set pairs a scheme's main colour with the text colour that reads on it: white on
    ''' the darker mains, black on LightBlue and LightGreen. The form sets below repeat the same
    ''' pairs, so a main colour changed here must be changed there too to keep that scheme's menus
    ''' and forms matching.
    ''' </summary>
    Public ReadOnly GoldMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(191, 144, 0), Color.White)
    Public ReadOnly DarkOrangeMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(230, 110, 20), Color.White)
    Public ReadOnly LightBlueMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(155, 194, 230), Color.Black)
    Public ReadOnly DarkBlueMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(31, 78, 121), Color.White)
    Public ReadOnly DarkPinkMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(176, 36, 110), Color.White)
    Public ReadOnly GrayMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(118, 118, 118), Color.White)
    Public ReadOnly LightGreenMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(169, 208, 142), Color.Black)
    Public ReadOnly DarkGreenMenuColor As MenuColor = MakeMenuColor(Color.FromArgb(56, 87, 35), Color.White)

    Public ReadOnly GoldFormColor As FormColor = MakeFormColor(Color.FromArgb(191, 144, 0), Color.White)
    Public ReadOnly DarkOrangeFormColor As FormColor = MakeFormColor(Color.FromArgb(230, 110, 20), Color.White)
    Public ReadOnly LightBlueFormColor As FormColor = MakeFormColor(Color.FromArgb(155, 194, 230), Color.Black)
    Public ReadOnly DarkBlueFormColor As FormColor = MakeFormColor(Color.FromArgb(31, 78, 121), Color.White)
    Public ReadOnly DarkPinkFormColor As FormColor = MakeFormColor(Color.FromArgb(176, 36, 110), Color.White)
    Public ReadOnly GrayFormColor As FormColor = MakeFormColor(Color.FromArgb(118, 118, 118), Color.White)
    Public ReadOnly LightGreenFormColor As FormColor = MakeFormColor(Color.FromArgb(169, 208, 142), Color.Black)
    Public ReadOnly DarkGreenFormColor As FormColor = MakeFormColor(Color.FromArgb(56, 87, 35), Color.White)

    ''' <summary>
    ''' ColorTranslator.ToWin32 packs red into the lowest byte, green into the next and blue into
    ''' the third, and the alpha value is not kept.
    ''' </summary>
    Private Function W(c As Color) As Integer
        Return ColorTranslator.ToWin32(c)
    End Function

    ''' <summary>
    ''' Moves a colour towards white (amount &gt; 0) or black (amount &lt; 0), amount between -1 and 1.
    ''' </summary>
    Private Function Shade(c As Color, amount As Double) As Color
        ' An amount of 0 picks black as the target, but the factor is also 0, so the colour comes
        ' back unchanged.
        Dim target = If(amount > 0, 255, 0)
        Dim f = Math.Abs(amount)
        ' CInt rounds halves to even. Each channel stays within 0–255 while amount is between -1
        ' and 1. Example: Gold (191,144,0) at -0.3 gives (133.7,100.8,0), which becomes
        ' (134,101,0).
        Return Color.FromArgb(CInt(c.R + (target - c.R) * f), CInt(c.G + (target - c.G) * f), CInt(c.B + (target - c.B) * f))
    End Function

    ''' <summary>
    ''' The second state is a pale tint with black text, whatever the scheme's text colour. For
    ''' Gold, 0.75 towards white gives (239,227,191).
    ''' </summary>
    Private Function MakeMenuColor(main As Color, text As Color) As MenuColor
        Dim m As MenuColor
        m.IconColor = W(main)
        m.BackColor1 = W(main)
        m.TextColor1 = W(text)
        m.BorderColor1 = W(Shade(main, -0.3))
        m.BackColor2 = W(Shade(main, 0.75))
        m.TextColor2 = W(Color.Black)
        m.BorderColor2 = W(main)
        ' Hover darkens by 50% and pressed by 70%, so a pressed item reads darker than a hovered
        ' one.
        m.HoverForeColor = W(Shade(main, -0.5))
        m.PressedForeColor = W(Shade(main, -0.7))
        Return m
    End Function

    ''' <summary>
    ''' Header and footer use the main colour and the text colour. The detail area is an 85% tint
    ''' with black text, and its labels are 60% darker than the main colour.
    ''' </summary>
    Private Function MakeFormColor(main As Color, text As Color) As FormColor
        Dim f As FormColor
        f.ButtonBackColor = W(main)
        f.ButtonTextColor = W(text)
        f.ButtonBorderColor = W(Shade(main, -0.3))
        ' Hover lightens by 30% and pressed darkens by 30%, so the two sit evenly around the
        ' button colour; both keep the text colour as foreground.
        f.HoverColor = W(Shade(main, 0.3))
        f.PressedColor = W(Shade(main, -0.3))
        f.HoverForeColor = W(text)
        f.PressedForeColor = W(text)
        f.HeaderColor1 = W(main)
        f.DetailColor1 = W(Shade(main, 0.85))
        f.FooterColor1 = W(main)
        ' The second header and footer colour is a half tint, and the second detail colour is
        ' plain white.
        f.HeaderColor2 = W(Shade(main, 0.5))
        f.DetailColor2 = W(Color.White)
        f.FooterColor2 = W(Shade(main, 0.5))
        f.HeaderLabelColor = W(text)
        f.HeaderTextColor = W(text)
        f.HeaderBorderColor = W(Shade(main, -0.3))
        f.DetailLabelColor = W(Shade(main, -0.6))
        f.DetailTextColor = W(Color.Black)
        f.DetailBorderColor = W(Shade(main, -0.2))
        f.FooterLabelColor = W(text)
        f.FooterTextColor = W(text)
        f.FooterBorderColor = W(Shade(main, -0.3))
        Return f
    End Function
End Module
End Namespace
