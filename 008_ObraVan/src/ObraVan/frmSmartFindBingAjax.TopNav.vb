' Defines the form's banner as a private nested UserControl: a 71 px strip with a stretched
' background image, the "Smart Find™" caption in a 43 px top row, and a right-aligned close button
' in the second row. The banner does no work itself; a click on its button is re-raised as
' CloseClicked, which the form handles by closing.
Imports ObraVan.ObraVan.DataClasses
Imports ObraVan.ObraVan.Utilities
Imports ObraVan.ObraVan.CustomControls
Namespace ObraVan
Partial Public Class frmSmartFindBingAjax
    Inherits Form


    Private Class topNav
        Inherits System.Windows.Forms.UserControl

        Private m_tblMain As New TableLayoutPanel
        Private m_lblCaption As New Label
        Private m_ToolTip As New ToolTip
        Private WithEvents m_btnClose As ImageButton
        Private m_Loaded As Boolean = False

        Public Event CloseClicked(ByVal sender As Object, ByVal e As System.EventArgs)

        Public Sub New()

            SetProperties()
            LoadControls()

            m_Loaded = True

        End Sub

        Private Sub SetProperties()

            Me.BackgroundImage = Get_Resource_Bitmap("BannerBackground.png")

            Me.BackgroundImageLayout = ImageLayout.Stretch
            Me.Height = 71
            Me.Font = New Drawing.Font("Calibri", 11)

        End Sub

        Private Sub LoadControls()

            With m_ToolTip
                .AutoPopDelay = 5000 'default
                .InitialDelay = 1000
                .ReshowDelay = 500
                .ShowAlways = True
            End With

            ' Row 0 is fixed at 43 px for the caption, and row 1 takes the rest of the 71 px
            ' height; the button panel sits in column 1 of that row.
            With m_tblMain
                .RowCount = 2
                .ColumnCount = 2
                .Height = 71
                .Margin = New Padding(0)
                .RowStyles.Add(New RowStyle(SizeType.Absolute, 43))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                .BackColor = Color.Transparent
            End With

            Me.Controls.Add(m_tblMain)
            m_tblMain.Dock = DockStyle.Fill

            With m_lblCaption
                .Font = New Drawing.Font(Me.Font.Name, 24)
                .Text = "Smart Find™"
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(m_lblCaption, 0, 0)
            m_lblCaption.Anchor = AnchorStyles.Left

            ' The right-to-left flow and right anchor keep the button against the banner's right
            ' edge.
            Dim flpButtons As New FlowLayoutPanel
            With flpButtons
                .FlowDirection = FlowDirection.RightToLeft
                .Margin = New Padding(0)
                .Padding = New Padding(0)
                .AutoSize = True
                .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                .Anchor = AnchorStyles.Right
            End With
            m_tblMain.Controls.Add(flpButtons, 1, 1)

            m_btnClose = New ImageButton(Get_Resource_Icon("Close.ico").ToBitmap)
            m_ToolTip.SetToolTip(m_btnClose, "Close")
            With m_btnClose
                .Size = New Drawing.Size(22, 22)
                .Margin = New Padding(2, 2, 4, 2)
                .Anchor = AnchorStyles.Right
            End With
            flpButtons.Controls.Add(m_btnClose)

        End Sub

        Private Sub m_btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnClose.Click
            ' Forwards the original sender and args; the form's m_TopNav_CloseClicked handler
            ' closes the window.
            RaiseEvent CloseClicked(sender, e)
        End Sub

    End Class

End Class
End Namespace
