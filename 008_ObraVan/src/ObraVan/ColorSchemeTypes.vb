' Color scheme selection and the color sets each scheme provides, for menus and for forms.
' ColorSchemesEnum names eight schemes numbered 1 to 8. MenuColor and FormColor hold their colors
' as Integer, which suits the COM interface that returns them. The Structs variants keep the same
' fields field for field, but as System.Drawing.Color.
Imports System.Drawing

Namespace ObraVan
''' <summary>
''' No member has the value 0, so an uninitialized Short of this type matches none of the named
''' schemes.
''' </summary>
Public Enum ColorSchemesEnum As Short
    Gold = 1
    DarkOrange = 2
    LightBlue = 3
    DarkBlue = 4
    DarkPink = 5
    Gray = 6
    LightGreen = 7
    DarkGreen = 8
End Enum
End Namespace

''' <summary>
''' Fields with suffixes 1 and 2 form two parallel back, text and border sets.
''' </summary>
Public Structure MenuColor
    Public IconColor As Integer
    Public BackColor1 As Integer
    Public TextColor1 As Integer
    Public BorderColor1 As Integer
    Public BackColor2 As Integer
    Public TextColor2 As Integer
    Public BorderColor2 As Integer
    Public HoverForeColor As Integer
    Public PressedForeColor As Integer
End Structure

''' <summary>
''' Header, detail and footer regions each get two background colors, numbered 1 and 2, plus a
''' label, text and border color.
''' </summary>
Public Structure FormColor
    Public ButtonBackColor As Integer
    Public ButtonTextColor As Integer
    Public ButtonBorderColor As Integer
    Public HoverColor As Integer
    Public PressedColor As Integer


    Public HoverForeColor As Integer
    Public PressedForeColor As Integer

    Public HeaderColor1 As Integer
    Public DetailColor1 As Integer
    Public FooterColor1 As Integer
    Public HeaderColor2 As Integer
    Public DetailColor2 As Integer
    Public FooterColor2 As Integer

    Public HeaderLabelColor As Integer
    Public HeaderTextColor As Integer
    Public HeaderBorderColor As Integer

    Public DetailLabelColor As Integer
    Public DetailTextColor As Integer
    Public DetailBorderColor As Integer

    Public FooterLabelColor As Integer
    Public FooterTextColor As Integer
    Public FooterBorderColor As Integer

End Structure

''' <summary>
''' Mirrors MenuColor field for field, with Color values instead of Integer.
''' </summary>
Public Structure MenuColorStructs
    Public IconColor As Color
    Public BackColor1 As Color
    Public TextColor1 As Color
    Public BorderColor1 As Color
    Public BackColor2 As Color
    Public TextColor2 As Color
    Public BorderColor2 As Color
    Public HoverForeColor As Color
    Public PressedForeColor As Color
End Structure

''' <summary>
''' Mirrors FormColor field for field, so a field added to one must be added to the other.
''' </summary>
Public Structure FormColorStructs
    Public ButtonBackColor As Color
    Public ButtonTextColor As Color
    Public ButtonBorderColor As Color
    Public HoverColor As Color
    Public PressedColor As Color

    Public HoverForeColor As Color
    Public PressedForeColor As Color

    Public HeaderColor1 As Color
    Public DetailColor1 As Color
    Public FooterColor1 As Color
    Public HeaderColor2 As Color
    Public DetailColor2 As Color
    Public FooterColor2 As Color

    Public HeaderLabelColor As Color
    Public HeaderTextColor As Color
    Public HeaderBorderColor As Color

    Public DetailLabelColor As Color
    Public DetailTextColor As Color
    Public DetailBorderColor As Color

    Public FooterLabelColor As Color
    Public FooterTextColor As Color
    Public FooterBorderColor As Color

End Structure
