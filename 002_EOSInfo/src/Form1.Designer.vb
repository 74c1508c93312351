<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
    Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
    Me.StatusLabel = New System.Windows.Forms.Label
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.RefreshButton = New System.Windows.Forms.Button
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.ButtonPanel = New System.Windows.Forms.Panel
    Me.AboutButton = New System.Windows.Forms.Button
    Me.CloseButton = New System.Windows.Forms.Button
    Me.Panel1.SuspendLayout()
    Me.ButtonPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'PropertyGrid1
    '
    Me.PropertyGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
              Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.PropertyGrid1.Location = New System.Drawing.Point(12, 12)
    Me.PropertyGrid1.Name = "PropertyGrid1"
    Me.PropertyGrid1.Size = New System.Drawing.Size(268, 279)
    Me.PropertyGrid1.TabIndex = 0
    Me.PropertyGrid1.ToolbarVisible = False
    '
    'StatusLabel
    '
    Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.StatusLabel.BackColor = System.Drawing.Color.White
    Me.StatusLabel.Location = New System.Drawing.Point(16, 52)
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusLabel.Size = New System.Drawing.Size(260, 26)
    Me.StatusLabel.TabIndex = 2
    Me.StatusLabel.Text = "未连接照相机."
    Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.ButtonPanel)
    Me.Panel1.Controls.Add(Me.RefreshButton)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(0, 297)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(292, 47)
    Me.Panel1.TabIndex = 3
    '
    'RefreshButton
    '
    Me.RefreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.RefreshButton.Image = CType(resources.GetObject("RefreshButton.Image"), System.Drawing.Image)
    Me.RefreshButton.Location = New System.Drawing.Point(15, 11)
    Me.RefreshButton.Name = "RefreshButton"
    Me.RefreshButton.Size = New System.Drawing.Size(29, 23)
    Me.RefreshButton.TabIndex = 2
    Me.ToolTip1.SetToolTip(Me.RefreshButton, "刷新显示")
    Me.RefreshButton.UseVisualStyleBackColor = True
    '
    'ButtonPanel
    '
    Me.ButtonPanel.Controls.Add(Me.AboutButton)
    Me.ButtonPanel.Controls.Add(Me.CloseButton)
    Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Right
    Me.ButtonPanel.Location = New System.Drawing.Point(113, 0)
    Me.ButtonPanel.Name = "ButtonPanel"
    Me.ButtonPanel.Size = New System.Drawing.Size(179, 47)
    Me.ButtonPanel.TabIndex = 3
    '
    'AboutButton
    '
    Me.AboutButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.AboutButton.Location = New System.Drawing.Point(10, 12)
    Me.AboutButton.Name = "AboutButton"
    Me.AboutButton.Size = New System.Drawing.Size(75, 23)
    Me.AboutButton.TabIndex = 5
    Me.AboutButton.Text = "关于..."
    Me.AboutButton.UseVisualStyleBackColor = True
    '
    'CloseButton
    '
    Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CloseButton.Location = New System.Drawing.Point(91, 12)
    Me.CloseButton.Name = "CloseButton"
    Me.CloseButton.Size = New System.Drawing.Size(75, 23)
    Me.CloseButton.TabIndex = 4
    Me.CloseButton.Text = "关闭"
    Me.CloseButton.UseVisualStyleBackColor = True
    '
    'Form1
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(292, 344)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.PropertyGrid1)
    Me.Controls.Add(Me.StatusLabel)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "Form1"
    Me.Text = "EOSInfo"
    Me.Panel1.ResumeLayout(False)
    Me.ButtonPanel.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
  Friend WithEvents StatusLabel As System.Windows.Forms.Label
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents RefreshButton As System.Windows.Forms.Button
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
  Friend WithEvents AboutButton As System.Windows.Forms.Button
  Friend WithEvents CloseButton As System.Windows.Forms.Button

End Class
