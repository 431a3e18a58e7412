<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucAFMMain
    Inherits IAnalysisControl

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            components?.Dispose()
            moFormInputs?.Dispose()
            moFormResults?.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavJoints = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavResults = New DevExpress.XtraBars.BarButtonItem()
        Me.bmAFM = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmAFM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        Me.pnlNavigation.Size = New System.Drawing.Size(647, 33)
        '
        'pnlContent
        '
        Me.pnlContent.Size = New System.Drawing.Size(647, 486)
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavResults)})
        Me.mnuNav.Manager = Me.bmAFM
        Me.mnuNav.Name = "mnuNav"
        '
        'mnuNavInputs
        '
        Me.mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavInputs.Caption = "mnuNavInputs"
        Me.mnuNavInputs.GroupIndex = 1
        Me.mnuNavInputs.Id = 0
        Me.mnuNavInputs.Name = "mnuNavInputs"
        '
        'mnuNavJoints
        '
        Me.mnuNavJoints.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavJoints.Caption = "mnuNavJoints"
        Me.mnuNavJoints.GroupIndex = 1
        Me.mnuNavJoints.Id = 1
        Me.mnuNavJoints.Name = "mnuNavJoints"
        '
        'mnuNavResults
        '
        Me.mnuNavResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavResults.Caption = "mnuNavResults"
        Me.mnuNavResults.GroupIndex = 1
        Me.mnuNavResults.Id = 2
        Me.mnuNavResults.Name = "mnuNavResults"
        '
        'bmAFM
        '
        Me.bmAFM.DockControls.Add(Me.barDockControlTop)
        Me.bmAFM.DockControls.Add(Me.barDockControlBottom)
        Me.bmAFM.DockControls.Add(Me.barDockControlLeft)
        Me.bmAFM.DockControls.Add(Me.barDockControlRight)
        Me.bmAFM.Form = Me
        Me.bmAFM.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavInputs, Me.mnuNavJoints, Me.mnuNavResults})
        Me.bmAFM.MaxItemId = 3
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(647, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 541)
        Me.barDockControlBottom.Size = New System.Drawing.Size(647, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 541)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(647, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 541)
        '
        'ucAFMMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "ucAFMMain"
        Me.Size = New System.Drawing.Size(647, 541)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.pnlNavigation, 0)
        Me.Controls.SetChildIndex(Me.pnlContent, 0)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmAFM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents bmAFM As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavJoints As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavResults As DevExpress.XtraBars.BarButtonItem

End Class
