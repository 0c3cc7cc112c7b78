<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectManagerControl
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
        Me.MainProjectForm1 = New ProjectManager.MainProjectForm()
        Me.SuspendLayout()
        '
        'MainProjectForm1
        '
        Me.MainProjectForm1.BackColor = System.Drawing.SystemColors.Window
        Me.MainProjectForm1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.MainProjectForm1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainProjectForm1.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainProjectForm1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.MainProjectForm1.Location = New System.Drawing.Point(0, 0)
        Me.MainProjectForm1.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        Me.MainProjectForm1.Name = "MainProjectForm1"
        Me.MainProjectForm1.Size = New System.Drawing.Size(1000, 443)
        Me.MainProjectForm1.TabIndex = 3
        '
        'ProjectManagerControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.Controls.Add(Me.MainProjectForm1)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ProjectManagerControl"
        Me.Size = New System.Drawing.Size(1000, 443)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainProjectForm1 As ProjectManager.MainProjectForm

End Class
