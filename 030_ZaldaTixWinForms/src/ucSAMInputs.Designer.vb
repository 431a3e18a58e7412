<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMInputs
    Inherits IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
    Me.ucShortContinuousInputs = New ZaldaTix.WinForms.SamRideQualityInputsV()
    Me.ucLongContinuous = New ZaldaTix.WinForms.SamRideQualityInputsV()
    Me.ucFixedIntervalInputs = New ZaldaTix.WinForms.SamRideQualityInputsV()
    Me.grpComparison = New System.Windows.Forms.GroupBox()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.lnkComparisonFilter = New System.Windows.Forms.LinkLabel()
    Me.lblComparisonType = New System.Windows.Forms.Label()
    Me.lblComparisonFilter = New System.Windows.Forms.Label()
    Me.ddComparisonType = New System.Windows.Forms.ComboBox()
    Me.txtStraightedgeLength = New System.Windows.Forms.TextBox()
    Me.lblStraightedgeLength = New System.Windows.Forms.Label()
    Me.pnlInputs = New System.Windows.Forms.Panel()
    Me.grpComparison.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.pnlInputs.SuspendLayout()
    Me.SuspendLayout()
    '
    'ucProfiles
    '
    Me.ucProfiles.AllowMultipleBasis = False
    Me.ucProfiles.AllowStandalone250Filter = False
    Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
    Me.ucProfiles.Appearance.Options.UseBackColor = True
    Me.ucProfiles.Location = New System.Drawing.Point(306, 0)
    Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
    Me.ucProfiles.Name = "ucProfiles"
    Me.ucProfiles.Size = New System.Drawing.Size(277, 600)
    Me.ucProfiles.TabIndex = 1
    '
    'ucShortContinuousInputs
    '
    Me.ucShortContinuousInputs.BackColor = System.Drawing.SystemColors.Control
    Me.ucShortContinuousInputs.Dock = System.Windows.Forms.DockStyle.Top
    Me.ucShortContinuousInputs.Location = New System.Drawing.Point(4, 0)
    Me.ucShortContinuousInputs.Name = "ucShortContinuousInputs"
    Me.ucShortContinuousInputs.Size = New System.Drawing.Size(293, 135)
    Me.ucShortContinuousInputs.TabIndex = 0
    Me.ucShortContinuousInputs.ViewModel = Nothing
    '
    'ucLongContinuous
    '
    Me.ucLongContinuous.BackColor = System.Drawing.SystemColors.Control
    Me.ucLongContinuous.Dock = System.Windows.Forms.DockStyle.Top
    Me.ucLongContinuous.Location = New System.Drawing.Point(4, 135)
    Me.ucLongContinuous.Name = "ucLongContinuous"
    Me.ucLongContinuous.Size = New System.Drawing.Size(293, 135)
    Me.ucLongContinuous.TabIndex = 1
    Me.ucLongContinuous.ViewModel = Nothing
    '
    'ucFixedIntervalInputs
    '
    Me.ucFixedIntervalInputs.BackColor = System.Drawing.SystemColors.Control
    Me.ucFixedIntervalInputs.Dock = System.Windows.Forms.DockStyle.Top
    Me.ucFixedIntervalInputs.Location = New System.Drawing.Point(4, 270)
    Me.ucFixedIntervalInputs.Name = "ucFixedIntervalInputs"
    Me.ucFixedIntervalInputs.Size = New System.Drawing.Size(293, 135)
    Me.ucFixedIntervalInputs.TabIndex = 2
    Me.ucFixedIntervalInputs.ViewModel = Nothing
    '
    'grpComparison
    '
    Me.grpComparison.BackColor = System.Drawing.SystemColors.Control
    Me.grpComparison.Controls.Add(Me.TableLayoutPanel1)
    Me.grpComparison.Dock = System.Windows.Forms.DockStyle.Top
    Me.grpComparison.Location = New System.Drawing.Point(4, 405)
    Me.grpComparison.Margin = New System.Windows.Forms.Padding(3, 3, 6, 3)
    Me.grpComparison.Name = "grpComparison"
    Me.grpComparison.Size = New System.Drawing.Size(293, 128)
    Me.grpComparison.TabIndex = 3
    Me.grpComparison.TabStop = False
    Me.grpComparison.Text = "grpComparison"
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TableLayoutPanel1.AutoSize = True
    Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.lnkComparisonFilter, 0, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.lblComparisonType, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.lblComparisonFilter, 0, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.ddComparisonType, 1, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.txtStraightedgeLength, 1, 1)
    Me.TableLayoutPanel1.Controls.Add(Me.lblStraightedgeLength, 0, 1)
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 20)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 4
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(280, 94)
    Me.TableLayoutPanel1.TabIndex = 3
    '
    'lnkComparisonFilter
    '
    Me.TableLayoutPanel1.SetColumnSpan(Me.lnkComparisonFilter, 2)
    Me.lnkComparisonFilter.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lnkComparisonFilter.Location = New System.Drawing.Point(3, 74)
    Me.lnkComparisonFilter.Name = "lnkComparisonFilter"
    Me.lnkComparisonFilter.Size = New System.Drawing.Size(274, 20)
    Me.lnkComparisonFilter.TabIndex = 5
    Me.lnkComparisonFilter.TabStop = True
    Me.lnkComparisonFilter.Text = "lnkComparisonFilter"
    Me.lnkComparisonFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblComparisonType
    '
    Me.lblComparisonType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblComparisonType.AutoSize = True
    Me.lblComparisonType.Location = New System.Drawing.Point(3, 0)
    Me.lblComparisonType.Name = "lblComparisonType"
    Me.lblComparisonType.Size = New System.Drawing.Size(97, 27)
    Me.lblComparisonType.TabIndex = 0
    Me.lblComparisonType.Text = "lblComparisonType"
    Me.lblComparisonType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblComparisonFilter
    '
    Me.lblComparisonFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblComparisonFilter.AutoSize = True
    Me.lblComparisonFilter.Location = New System.Drawing.Point(3, 54)
    Me.lblComparisonFilter.Name = "lblComparisonFilter"
    Me.lblComparisonFilter.Size = New System.Drawing.Size(97, 20)
    Me.lblComparisonFilter.TabIndex = 4
    Me.lblComparisonFilter.Text = "lblComparisonFilter"
    Me.lblComparisonFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'ddComparisonType
    '
    Me.ddComparisonType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ddComparisonType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.ddComparisonType.FormattingEnabled = True
    Me.ddComparisonType.Location = New System.Drawing.Point(121, 3)
    Me.ddComparisonType.Name = "ddComparisonType"
    Me.ddComparisonType.Size = New System.Drawing.Size(156, 21)
    Me.ddComparisonType.TabIndex = 1
    '
    'txtStraightedgeLength
    '
    Me.txtStraightedgeLength.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtStraightedgeLength.Location = New System.Drawing.Point(207, 30)
    Me.txtStraightedgeLength.Name = "txtStraightedgeLength"
    Me.txtStraightedgeLength.Size = New System.Drawing.Size(70, 21)
    Me.txtStraightedgeLength.TabIndex = 3
    Me.txtStraightedgeLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'lblStraightedgeLength
    '
    Me.lblStraightedgeLength.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblStraightedgeLength.AutoSize = True
    Me.lblStraightedgeLength.Location = New System.Drawing.Point(3, 27)
    Me.lblStraightedgeLength.Name = "lblStraightedgeLength"
    Me.lblStraightedgeLength.Size = New System.Drawing.Size(112, 27)
    Me.lblStraightedgeLength.TabIndex = 2
    Me.lblStraightedgeLength.Text = "lblStraightedgeLength"
    Me.lblStraightedgeLength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'pnlInputs
    '
    Me.pnlInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.pnlInputs.AutoScroll = True
    Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
    Me.pnlInputs.Controls.Add(Me.grpComparison)
    Me.pnlInputs.Controls.Add(Me.ucFixedIntervalInputs)
    Me.pnlInputs.Controls.Add(Me.ucLongContinuous)
    Me.pnlInputs.Controls.Add(Me.ucShortContinuousInputs)
    Me.pnlInputs.Location = New System.Drawing.Point(1, 1)
    Me.pnlInputs.Margin = New System.Windows.Forms.Padding(1)
    Me.pnlInputs.Name = "pnlInputs"
    Me.pnlInputs.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
    Me.pnlInputs.Size = New System.Drawing.Size(301, 598)
    Me.pnlInputs.TabIndex = 3
    '
    'ucSAMInputs
    '
    Me.BackColor = System.Drawing.Color.White
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.pnlInputs)
    Me.Controls.Add(Me.ucProfiles)
    Me.Name = "ucSAMInputs"
    Me.Size = New System.Drawing.Size(583, 600)
    Me.grpComparison.ResumeLayout(False)
    Me.grpComparison.PerformLayout()
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    Me.pnlInputs.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Private WithEvents ucProfiles As ProfileSelector
  Private WithEvents ucShortContinuousInputs As SamRideQualityInputsV
  Private WithEvents ucLongContinuous As SamRideQualityInputsV
  Private WithEvents ucFixedIntervalInputs As SamRideQualityInputsV
  Private WithEvents lnkComparisonFilter As System.Windows.Forms.LinkLabel
  Private WithEvents lblComparisonFilter As System.Windows.Forms.Label
  Private WithEvents lblStraightedgeLength As System.Windows.Forms.Label
  Private WithEvents txtStraightedgeLength As System.Windows.Forms.TextBox
  Private WithEvents ddComparisonType As System.Windows.Forms.ComboBox
  Private WithEvents lblComparisonType As System.Windows.Forms.Label
  Private WithEvents grpComparison As System.Windows.Forms.GroupBox
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Private WithEvents pnlInputs As System.Windows.Forms.Panel

End Class
