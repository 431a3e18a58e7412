<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageBoxEx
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

  Private WithEvents picIcon As System.Windows.Forms.PictureBox
  Private WithEvents lblMessage As System.Windows.Forms.Label
  Private WithEvents tblButtons As System.Windows.Forms.TableLayoutPanel

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.tblButtons = New System.Windows.Forms.TableLayoutPanel()
    Me.picIcon = New System.Windows.Forms.PictureBox()
    Me.lblMessage = New System.Windows.Forms.Label()
    CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'tblButtons
    '
    Me.tblButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tblButtons.AutoSize = True
    Me.tblButtons.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.tblButtons.ColumnCount = 1
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.tblButtons.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddColumns
    Me.tblButtons.Location = New System.Drawing.Point(72, 139)
    Me.tblButtons.Name = "tblButtons"
    Me.tblButtons.RowCount = 1
    Me.tblButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tblButtons.Size = New System.Drawing.Size(0, 0)
    Me.tblButtons.TabIndex = 1
    '
    'picIcon
    '
    Me.picIcon.Location = New System.Drawing.Point(18, 12)
    Me.picIcon.Name = "picIcon"
    Me.picIcon.Size = New System.Drawing.Size(32, 32)
    Me.picIcon.TabIndex = 3
    Me.picIcon.TabStop = False
    '
    'lblMessage
    '
    Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblMessage.Location = New System.Drawing.Point(79, 12)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(215, 89)
    Me.lblMessage.TabIndex = 0
    '
    'MessageBoxEx
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(306, 155)
    Me.Controls.Add(Me.lblMessage)
    Me.Controls.Add(Me.picIcon)
    Me.Controls.Add(Me.tblButtons)
    Me.DoubleBuffered = True
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(312, 180)
    Me.Name = "MessageBoxEx"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "MessageBoxEx"
    CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
