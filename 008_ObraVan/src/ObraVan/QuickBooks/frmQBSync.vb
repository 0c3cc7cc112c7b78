' Fixed, always-on-top status window without a close box. It shows one message in a label sized to
' the client area less a 20-pixel margin on each side.
Imports ObraVan.ObraVan.CustomControls

Namespace ObraVan.QuickBooks
    Public Class frmQBSync

        Public Sub New()
            Size = New System.Drawing.Size(550, 300)
            TopMost = True
            ShowInTaskbar = False
            BackColor = Color.White
            FormBorderStyle = FormBorderStyle.FixedDialog
            Text = "Smart Service -> QuickBooks Accounting Link"
            Font = New Font("Calibri", 11.0F, FontStyle.Regular, GraphicsUnit.Point)
            ControlBox = False

            m_Label = New Label
            m_Label.Location = New Point(20, 20)
            m_Label.AutoSize = False
            ' Uses ClientSize, which follows from the outer Size set above, minus the border and
            ' caption.
            m_Label.Size = New Size(ClientSize.Width - 40, ClientSize.Height - 40)
            m_Label.ForeColor = CustomColors.LabelColor
            Me.Controls.Add(m_Label)
        End Sub

        ''' <summary>
        ''' Refresh repaints the label at once. DoEvents processes pending messages so the text
        ''' shows while the calling thread keeps working. It can also run other event handlers in
        ''' the middle of the caller's work.
        ''' </summary>
        Public Sub Set_Status(pText As String)
            m_Label.Text = pText
            Refresh()
            System.Threading.Thread.Sleep(0)
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(0)
        End Sub

    End Class
End Namespace
