''' <summary>
''' Colors a control tree by control type, Tag text and form section. Style walks the tree
''' depth-first, parent before children, and calls StyleSingleControl on each control. That method
''' dispatches to StyleButton or StyleLabel and then applies any header Tag color.
''' </summary>
Public Class StyleFormControls

#Region "Enums"

    Enum FormSection
        Header = 1
        Detail = 2
        Footer = 3
    End Enum

#End Region

#Region "Style"

    Public Sub New()

    End Sub

    Public Sub Style(ByVal ctl As Control, ByVal useMenu As Boolean, ByVal section As FormSection)

        StyleSingleControl(ctl, useMenu, section)

        For Each childControl As Control In ctl.Controls
            Style(childControl, useMenu, section)
        Next

    End Sub

    Public Sub StyleSingleControl(ByVal ctl As Control, ByVal useMenu As Boolean, ByVal section As FormSection)
        Dim tg As String = (If(ctl.Tag, String.Empty)).ToString

        ' "Override" skips only this control; Style still descends into its children, so they are
        ' styled normally.
        If tg = "Override" Then Return

        ' Matches the exact runtime type, so subclasses of Button, Label or CheckBox fall through
        ' unstyled; CheckBox takes button styling.
        Select Case ctl.GetType()
            Case GetType(Button)
                StyleButton(ctl, useMenu, section)

            Case GetType(Label)
                StyleLabel(ctl, useMenu, section)

            Case GetType(CheckBox)
                StyleButton(ctl, useMenu, section)

        End Select

        ' Runs after the type styling, so a Header1 or Header2 Tag overrides any BackColor set
        ' above.
        If tg = "Header1" Then
            ctl.BackColor = ObraVan.ColorEnums.MenuColors.BackColor1

        ElseIf tg = "Header2" Then
            ctl.BackColor = ObraVan.ColorEnums.MenuColors.BackColor2

        End If

    End Sub

    Private Sub StyleButton(ByVal ctl As Control, ByVal useMenu As Boolean, ByVal section As FormSection)

        ' In menu mode only the text color changes, and the existing background stays.
        If useMenu Then
            ctl.ForeColor = ObraVan.ColorEnums.MenuColors.TextColor1
            Return
        End If

        ctl.BackColor = ObraVan.ColorEnums.FormColors.ButtonBackColor
        ctl.ForeColor = ObraVan.ColorEnums.FormColors.ButtonTextColor

    End Sub

    Private Sub StyleLabel(ByVal ctl As Control, ByVal useMenu As Boolean, ByVal section As FormSection)

        If useMenu Then
            ctl.ForeColor = ObraVan.ColorEnums.MenuColors.TextColor1
            Return
        End If

        ' Each section picks its own text and background pair; any other value leaves the label's
        ' colors as they were.
        Select Case section
            Case FormSection.Header
                ctl.ForeColor = ObraVan.ColorEnums.FormColors.HeaderLabelColor
                ctl.BackColor = ObraVan.ColorEnums.FormColors.HeaderColor2

            Case FormSection.Detail
                ctl.ForeColor = ObraVan.ColorEnums.FormColors.DetailLabelColor
                ctl.BackColor = ObraVan.ColorEnums.FormColors.DetailColor2

            Case FormSection.Footer
                ctl.ForeColor = ObraVan.ColorEnums.FormColors.FooterLabelColor
                ctl.BackColor = ObraVan.ColorEnums.FormColors.FooterColor2

        End Select

    End Sub

#End Region

End Class
