<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox1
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
    Me.TitleLabel = New System.Windows.Forms.Label
    Me.VersionLabel = New System.Windows.Forms.Label
    Me.CopyrightLabel = New System.Windows.Forms.Label
    Me.DescriptionLabel = New System.Windows.Forms.Label
    Me.OKButton = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'TitleLabel
    '
    Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.TitleLabel.Location = New System.Drawing.Point(12, 12)
    Me.TitleLabel.Name = "TitleLabel"
    Me.TitleLabel.Size = New System.Drawing.Size(276, 17)
    Me.TitleLabel.TabIndex = 0
    Me.TitleLabel.Text = "Title"
    '
    'VersionLabel
    '
    Me.VersionLabel.Location = New System.Drawing.Point(12, 35)
    Me.VersionLabel.Name = "VersionLabel"
    Me.VersionLabel.Size = New System.Drawing.Size(276, 17)
    Me.VersionLabel.TabIndex = 1
    Me.VersionLabel.Text = "Version"
    '
    'CopyrightLabel
    '
    Me.CopyrightLabel.Location = New System.Drawing.Point(12, 58)
    Me.CopyrightLabel.Name = "CopyrightLabel"
    Me.CopyrightLabel.Size = New System.Drawing.Size(276, 17)
    Me.CopyrightLabel.TabIndex = 2
    Me.CopyrightLabel.Text = "Copyright"
    '
    'DescriptionLabel
    '
    Me.DescriptionLabel.Location = New System.Drawing.Point(12, 81)
    Me.DescriptionLabel.Name = "DescriptionLabel"
    Me.DescriptionLabel.Size = New System.Drawing.Size(276, 30)
    Me.DescriptionLabel.TabIndex = 3
    Me.DescriptionLabel.Text = "Description"
    '
    'OKButton
    '
    Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.OKButton.Location = New System.Drawing.Point(213, 117)
    Me.OKButton.Name = "OKButton"
    Me.OKButton.Size = New System.Drawing.Size(75, 23)
    Me.OKButton.TabIndex = 4
    Me.OKButton.Text = "确定"
    Me.OKButton.UseVisualStyleBackColor = True
    '
    'AboutBox1
    '
    Me.AcceptButton = Me.OKButton
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.OKButton
    Me.ClientSize = New System.Drawing.Size(300, 152)
    Me.Controls.Add(Me.OKButton)
    Me.Controls.Add(Me.DescriptionLabel)
    Me.Controls.Add(Me.CopyrightLabel)
    Me.Controls.Add(Me.VersionLabel)
    Me.Controls.Add(Me.TitleLabel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "AboutBox1"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "AboutBox1"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TitleLabel As System.Windows.Forms.Label
  Friend WithEvents VersionLabel As System.Windows.Forms.Label
  Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
  Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
  Friend WithEvents OKButton As System.Windows.Forms.Button

End Class
