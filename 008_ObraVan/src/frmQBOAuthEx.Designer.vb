<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQBOAuthEx
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        browser = New WebBrowser()
        Timer1 = New Timer(components)
        btnClose = New Button()
        SuspendLayout()
        ' 
        ' browser
        ' 
        browser.Location = New Point(1, 1)
        browser.MinimumSize = New Size(26, 28)
        browser.Name = "browser"
        browser.ScriptErrorsSuppressed = True
        browser.Size = New Size(1076, 886)
        browser.TabIndex = 1
        ' 
        ' btnClose
        ' 
        btnClose.AutoSize = True
        btnClose.DialogResult = DialogResult.Cancel
        btnClose.FlatStyle = FlatStyle.Flat
        btnClose.Location = New Point(495, 893)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(89, 45)
        btnClose.TabIndex = 1
        btnClose.Text = "&Close"
        ' 
        ' frmQBOAuthEx
        ' 
        AutoScaleDimensions = New SizeF(11F, 27F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(214), CByte(223), CByte(236))
        CancelButton = btnClose
        ClientSize = New Size(1078, 944)
        Controls.Add(btnClose)
        Controls.Add(browser)
        Font = New Font("Calibri", 11F)
        ForeColor = Color.FromArgb(CByte(0), CByte(73), CByte(165))
        FormBorderStyle = FormBorderStyle.FixedDialog
        Margin = New Padding(3, 4, 3, 4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmQBOAuthEx"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Smart Service QuickBooks Online Integration"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents browser As WebBrowser
    Friend WithEvents Timer1 As Timer
    Friend WithEvents btnClose As Button
End Class
