<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgressBar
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
        Me.lblRegionName = New System.Windows.Forms.Label()
        Me.progBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblRegionName
        '
        Me.lblRegionName.AutoSize = True
        Me.lblRegionName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegionName.Location = New System.Drawing.Point(25, 23)
        Me.lblRegionName.Name = "lblRegionName"
        Me.lblRegionName.Size = New System.Drawing.Size(45, 13)
        Me.lblRegionName.TabIndex = 0
        Me.lblRegionName.Text = "Label1"
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(28, 59)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(232, 23)
        Me.progBar.TabIndex = 1
        '
        'frmProgressBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 118)
        Me.Controls.Add(Me.progBar)
        Me.Controls.Add(Me.lblRegionName)
        Me.Name = "frmProgressBar"
        Me.Text = "Exporting Features..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRegionName As System.Windows.Forms.Label
    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
End Class
