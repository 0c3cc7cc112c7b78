' Keeps one active colour scheme for the whole process and exposes its menu and form colours, both
' as the raw values stored in ColorSchemes and as System.Drawing.Color structures. The scheme and
' the converted colours are held in Shared fields, so every instance and every caller sees the
' same scheme. SetColorScheme only marks the cache stale. The next read of any of the four colour
' properties calls AssureIsInitialized, which looks up the scheme's MenuColor and FormColor and
' converts each Win32 colour value with ColorTranslator.FromWin32. Until SetColorScheme is called,
' the scheme is DarkOrange.
Namespace ObraVan
''' <summary>
''' Exposed to COM under a fixed Guid and ProgId with no generated class interface, so COM callers
''' reach it only through IColorEnums.
''' </summary>
<System.Runtime.InteropServices.Guid("3E67D72A-0423-4653-9B07-8F0E699AD15B")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("ObraVan.ColorEnums")> _
Public Class ColorEnums
    Implements IColorEnums

    ''' <summary>
    ''' Shared, so a SetColorScheme call on any instance changes the colours that all instances and
    ''' the Shared properties return.
    ''' </summary>
    Private Shared CurrentColorScheme As ColorSchemesEnum = ColorSchemesEnum.DarkOrange

    ''' <summary>
    ''' False until AssureIsInitialized has filled all four cached values below, and set back to
    ''' False whenever the scheme changes.
    ''' </summary>
    Private Shared IsInitialized As Boolean
    Private Shared MyMenuColor As MenuColor
    Private Shared MyFormColor As FormColor

    ''' <summary>
    ''' Color-typed copies of the cached scheme values, rebuilt together with MyMenuColor and
    ''' MyFormColor.
    ''' </summary>
    Private Shared MyMenuColorStructs As MenuColorStructs
    Private Shared MyFormColorStructs As FormColorStructs

    Private Shared mColorEnums As ColorEnums = Nothing
    ''' <summary>
    ''' Created on first use so that the Shared AssureIsInitialized can call the instance lookup
    ''' methods GetMenuColor and GetFormColor.
    ''' </summary>
    Private Shared ReadOnly Property MyColorEnums As ColorEnums
        Get
            If (mColorEnums Is Nothing) Then
                mColorEnums = New ColorEnums
            End If
            Return mColorEnums
        End Get
    End Property

    Public Sub SetColorScheme(color As ColorSchemesEnum) Implements IColorEnums.SetColorScheme
        ' Setting the scheme already in use keeps the cache, so no reconversion happens.
        If color <> CurrentColorScheme Then
            CurrentColorScheme = color
            IsInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' Any value not listed, including a number outside the enum, falls to Case Else and yields the
    ''' DarkBlue menu colours; GetFormColor uses the same case list, so keep the two in step.
    ''' </summary>
    Public Function GetMenuColor(ByVal color As ColorSchemesEnum) As MenuColor Implements IColorEnums.GetMenuColor
        Select Case color
            Case ColorSchemesEnum.LightBlue
                Return ColorSchemes.LightBlueMenuColor
            Case ColorSchemesEnum.DarkPink
                Return ColorSchemes.DarkPinkMenuColor
            Case ColorSchemesEnum.Gray
                Return ColorSchemes.GrayMenuColor
            Case ColorSchemesEnum.LightGreen
                Return ColorSchemes.LightGreenMenuColor
            Case ColorSchemesEnum.DarkGreen
                Return ColorSchemes.DarkGreenMenuColor
            Case ColorSchemesEnum.Gold
                Return ColorSchemes.GoldMenuColor
            Case ColorSchemesEnum.DarkOrange
                Return ColorSchemes.DarkOrangeMenuColor
            Case Else
                Return ColorSchemes.DarkBlueMenuColor
        End Select
    End Function

    ''' <summary>
    ''' Mirrors GetMenuColor case for case, with the same DarkBlue fallback.
    ''' </summary>
    Public Function GetFormColor(ByVal color As ColorSchemesEnum) As FormColor Implements IColorEnums.GetFormColor
        Select Case color
            Case ColorSchemesEnum.LightBlue
                Return ColorSchemes.LightBlueFormColor
            Case ColorSchemesEnum.DarkPink
                Return ColorSchemes.DarkPinkFormColor
            Case ColorSchemesEnum.Gray
                Return ColorSchemes.GrayFormColor
            Case ColorSchemesEnum.LightGreen
                Return ColorSchemes.LightGreenFormColor
            Case ColorSchemesEnum.DarkGreen
                Return ColorSchemes.DarkGreenFormColor
            Case ColorSchemesEnum.Gold
                Return ColorSchemes.GoldFormColor
            Case ColorSchemesEnum.DarkOrange
                Return ColorSchemes.DarkOrangeFormColor
            Case Else
                Return ColorSchemes.DarkBlueFormColor
        End Select
    End Function

    ''' <summary>
    ''' Shared, so callers can read the converted colours without holding an instance; they still go
    ''' through the lazy cache.
    ''' </summary>
    Public Shared ReadOnly Property MenuColors As MenuColorStructs
        Get
            AssureIsInitialized()
            Return MyMenuColorStructs
        End Get
    End Property
    Public Shared ReadOnly Property FormColors As FormColorStructs
        Get
            AssureIsInitialized()
            Return MyFormColorStructs
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw scheme value from the shared cache, not a value tied to this instance.
    ''' </summary>
    Public ReadOnly Property MenuColor As MenuColor Implements IColorEnums.MenuColor
        Get
            AssureIsInitialized()
            Return MyMenuColor
        End Get
    End Property

    Public ReadOnly Property FormColor As FormColor Implements IColorEnums.FormColor
        Get
            AssureIsInitialized()
            Return MyFormColor
        End Get
    End Property

    ''' <summary>
    ''' Runs only while the cache is stale. For example, after SetColorScheme(Gold) the next read of
    ''' FormColor loads GoldMenuColor and GoldFormColor, converts 9 menu and 22 form values, and
    ''' sets the flag; later reads return the cached values with no work.
    ''' </summary>
    Private Shared Sub AssureIsInitialized()
        If Not (IsInitialized) Then
            MyMenuColor = MyColorEnums.GetMenuColor(CurrentColorScheme)
            MyFormColor = MyColorEnums.GetFormColor(CurrentColorScheme)

            With MyMenuColorStructs
                ' FromWin32 reads each Integer as a Win32 COLORREF (0x00BBGGRR), so a stored value
                ' of 255 becomes pure red.
                .IconColor = ColorTranslator.FromWin32(MyMenuColor.IconColor)
                .BackColor1 = ColorTranslator.FromWin32(MyMenuColor.BackColor1)
                .TextColor1 = ColorTranslator.FromWin32(MyMenuColor.TextColor1)
                .BorderColor1 = ColorTranslator.FromWin32(MyMenuColor.BorderColor1)
                .BackColor2 = ColorTranslator.FromWin32(MyMenuColor.BackColor2)
                .TextColor2 = ColorTranslator.FromWin32(MyMenuColor.TextColor2)
                .BorderColor2 = ColorTranslator.FromWin32(MyMenuColor.BorderColor2)
                .HoverForeColor = ColorTranslator.FromWin32(MyMenuColor.HoverForeColor)
                .PressedForeColor = ColorTranslator.FromWin32(MyMenuColor.PressedForeColor)
            End With

            With MyFormColorStructs
                .ButtonBackColor = ColorTranslator.FromWin32(MyFormColor.ButtonBackColor)
                .ButtonTextColor = ColorTranslator.FromWin32(MyFormColor.ButtonTextColor)
                .ButtonBorderColor = ColorTranslator.FromWin32(MyFormColor.ButtonBorderColor)
                .HoverColor = ColorTranslator.FromWin32(MyFormColor.HoverColor)
                .PressedColor = ColorTranslator.FromWin32(MyFormColor.PressedColor)
                .HoverForeColor = ColorTranslator.FromWin32(MyFormColor.HoverForeColor)
                .PressedForeColor = ColorTranslator.FromWin32(MyFormColor.PressedForeColor)
                .HeaderColor1 = ColorTranslator.FromWin32(MyFormColor.HeaderColor1)
                .DetailColor1 = ColorTranslator.FromWin32(MyFormColor.DetailColor1)
                .FooterColor1 = ColorTranslator.FromWin32(MyFormColor.FooterColor1)
                .HeaderColor2 = ColorTranslator.FromWin32(MyFormColor.HeaderColor2)
                .DetailColor2 = ColorTranslator.FromWin32(MyFormColor.DetailColor2)
                .FooterColor2 = ColorTranslator.FromWin32(MyFormColor.FooterColor2)
                .HeaderLabelColor = ColorTranslator.FromWin32(MyFormColor.HeaderLabelColor)
                .HeaderTextColor = ColorTranslator.FromWin32(MyFormColor.HeaderTextColor)
                .HeaderBorderColor = ColorTranslator.FromWin32(MyFormColor.HeaderBorderColor)
                .DetailLabelColor = ColorTranslator.FromWin32(MyFormColor.DetailLabelColor)
                .DetailTextColor = ColorTranslator.FromWin32(MyFormColor.DetailTextColor)
                .DetailBorderColor = ColorTranslator.FromWin32(MyFormColor.DetailBorderColor)
                .FooterLabelColor = ColorTranslator.FromWin32(MyFormColor.FooterLabelColor)
                .FooterTextColor = ColorTranslator.FromWin32(MyFormColor.FooterTextColor)
                .FooterBorderColor = ColorTranslator.FromWin32(MyFormColor.FooterBorderColor)
            End With
            ' The flag is set only after both structures are filled, so a failure partway through
            ' leaves the cache marked stale and it is retried on the next read.
            IsInitialized = True
        End If
    End Sub

End Class

End Namespace
