Namespace Global.ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditor
    Inherits IContentControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblFile = New DevExpress.XtraEditors.LabelControl()
        Me.ddFile = New ZaldaTix.WinForms.DXComboBox3()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnNavigation = New DevExpress.XtraEditors.DropDownButton()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuNavEvents = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSections = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavInfo = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavJoints = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavFiltering = New DevExpress.XtraBars.BarButtonItem()
        Me.bmEditor = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlNavigation = New DevExpress.XtraEditors.PanelControl()
        Me.pnlContent = New DevExpress.XtraEditors.PanelControl()
        CType(Me.ddFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNavigation.SuspendLayout()
        CType(Me.pnlContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFile
        '
        Me.lblFile.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblFile.Location = New System.Drawing.Point(165, 8)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(26, 13)
        Me.lblFile.TabIndex = 3
        Me.lblFile.Text = "lblFile"
        '
        'ddFile
        '
        Me.ddFile.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ddFile.Location = New System.Drawing.Point(197, 4)
        Me.ddFile.Name = "ddFile"
        Me.ddFile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddFile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddFile.Properties.Sorted = True
        Me.ddFile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddFile.Size = New System.Drawing.Size(188, 20)
        Me.ddFile.TabIndex = 4
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.lblFile, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ddFile, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnNavigation, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTitle, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(2, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(529, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnNavigation
        '
        Me.btnNavigation.DropDownControl = Me.mnuNav
        Me.btnNavigation.Image = My.Resources.Navigate_16x16
        Me.btnNavigation.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btnNavigation.Location = New System.Drawing.Point(391, 3)
        Me.btnNavigation.Name = "btnNavigation"
        Me.btnNavigation.ShowArrowButton = False
        Me.btnNavigation.Size = New System.Drawing.Size(135, 23)
        Me.btnNavigation.TabIndex = 0
        Me.btnNavigation.Text = "btnNavigation"
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavEvents), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSections), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInfo), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavFiltering), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavJoints)})
        Me.mnuNav.Manager = Me.bmEditor
        Me.mnuNav.Name = "mnuNav"
        '
        'mnuNavEvents
        '
        Me.mnuNavEvents.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavEvents.Caption = "mnuNavEvents"
        Me.mnuNavEvents.GroupIndex = 1
        Me.mnuNavEvents.Id = 4
        Me.mnuNavEvents.Name = "mnuNavEvents"
        '
        'mnuNavSections
        '
        Me.mnuNavSections.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSections.Caption = "mnuNavSections"
        Me.mnuNavSections.GroupIndex = 1
        Me.mnuNavSections.Id = 0
        Me.mnuNavSections.Name = "mnuNavSections"
        '
        'mnuNavInfo
        '
        Me.mnuNavInfo.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavInfo.Caption = "mnuNavInfo"
        Me.mnuNavInfo.GroupIndex = 1
        Me.mnuNavInfo.Id = 3
        Me.mnuNavInfo.Name = "mnuNavInfo"
        '
        'mnuNavJoints
        '
        Me.mnuNavJoints.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavJoints.Caption = "mnuNavJoints"
        Me.mnuNavJoints.GroupIndex = 1
        Me.mnuNavJoints.Id = 1
        Me.mnuNavJoints.Name = "mnuNavJoints"
        '
        'mnuNavFiltering
        '
        Me.mnuNavFiltering.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavFiltering.Caption = "mnuNavFiltering"
        Me.mnuNavFiltering.GroupIndex = 1
        Me.mnuNavFiltering.Id = 2
        Me.mnuNavFiltering.Name = "mnuNavFiltering"
        '
        'bmEditor
        '
        Me.bmEditor.DockControls.Add(Me.barDockControlTop)
        Me.bmEditor.DockControls.Add(Me.barDockControlBottom)
        Me.bmEditor.DockControls.Add(Me.barDockControlLeft)
        Me.bmEditor.DockControls.Add(Me.barDockControlRight)
        Me.bmEditor.Form = Me
        Me.bmEditor.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavSections, Me.mnuNavInfo, Me.mnuNavJoints, Me.mnuNavFiltering, Me.mnuNavEvents})
        Me.bmEditor.MaxItemId = 5
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(533, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 478)
        Me.barDockControlBottom.Size = New System.Drawing.Size(533, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 478)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(533, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 478)
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(3, 3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(54, 23)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "lblTitle"
        '
        'pnlNavigation
        '
        Me.pnlNavigation.AutoSize = True
        Me.pnlNavigation.Controls.Add(Me.TableLayoutPanel1)
        Me.pnlNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNavigation.Location = New System.Drawing.Point(0, 0)
        Me.pnlNavigation.Name = "pnlNavigation"
        Me.pnlNavigation.Size = New System.Drawing.Size(533, 33)
        Me.pnlNavigation.TabIndex = 0
        '
        'pnlContent
        '
        Me.pnlContent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 33)
        Me.pnlContent.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.pnlContent.Size = New System.Drawing.Size(533, 445)
        Me.pnlContent.TabIndex = 5
        '
        'ucEditor
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlNavigation)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "ucEditor"
        Me.Size = New System.Drawing.Size(533, 478)
        CType(Me.ddFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNavigation.ResumeLayout(False)
        Me.pnlNavigation.PerformLayout()
        CType(Me.pnlContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lblFile As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddFile As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents pnlNavigation As DevExpress.XtraEditors.PanelControl
    Private WithEvents btnNavigation As DevExpress.XtraEditors.DropDownButton
    Private WithEvents pnlContent As DevExpress.XtraEditors.PanelControl
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents bmEditor As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents lblTitle As DevExpress.XtraEditors.LabelControl
    Private WithEvents mnuNavSections As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavInfo As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavJoints As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavFiltering As DevExpress.XtraBars.BarButtonItem
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents mnuNavEvents As DevExpress.XtraBars.BarButtonItem
End Class
End Namespace
