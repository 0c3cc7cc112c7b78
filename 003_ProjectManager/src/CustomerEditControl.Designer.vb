<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomerEditControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.btnSelect = New System.Windows.Forms.Button
        Me.lblCustomerLink = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'btnSelect
        '
        Me.btnSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelect.Location = New System.Drawing.Point(7, 5)
        Me.btnSelect.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(34, 27)
        Me.btnSelect.TabIndex = 3
        Me.btnSelect.Text = "..."
        Me.btnSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'lblCustomerLink
        '
        Me.lblCustomerLink.AutoSize = True
        Me.lblCustomerLink.Location = New System.Drawing.Point(48, 10)
        Me.lblCustomerLink.Name = "lblCustomerLink"
        Me.lblCustomerLink.Size = New System.Drawing.Size(50, 18)
        Me.lblCustomerLink.TabIndex = 1
        Me.lblCustomerLink.TabStop = True
        Me.lblCustomerLink.Text = "(none)"
        '
        'CustomerEditControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.lblCustomerLink)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Name = "CustomerEditControl"
        Me.Size = New System.Drawing.Size(541, 42)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents lblCustomerLink As System.Windows.Forms.LinkLabel

End Class
