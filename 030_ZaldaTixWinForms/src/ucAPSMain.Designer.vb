<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucAPSMain
    Inherits IAnalysisControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            moFormInputs?.Dispose()
            moFormResults?.Dispose()
            components?.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.bmNavigation = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.mnuNavCorrelation = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavElevation = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSlope = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        Me.pnlNavigation.Size = New System.Drawing.Size(555, 33)
        '
        'pnlContent
        '
        Me.pnlContent.Size = New System.Drawing.Size(555, 587)
        '
        'bmNavigation
        '
        Me.bmNavigation.DockControls.Add(Me.barDockControlTop)
        Me.bmNavigation.DockControls.Add(Me.barDockControlBottom)
        Me.bmNavigation.DockControls.Add(Me.barDockControlLeft)
        Me.bmNavigation.DockControls.Add(Me.barDockControlRight)
        Me.bmNavigation.Form = Me
        Me.bmNavigation.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavCorrelation, Me.mnuNavElevation, Me.mnuNavSlope, Me.mnuNavInputs})
        Me.bmNavigation.MaxItemId = 8
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(555, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 642)
        Me.barDockControlBottom.Size = New System.Drawing.Size(555, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 642)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(555, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 642)
        '
        'mnuNavCorrelation
        '
        Me.mnuNavCorrelation.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavCorrelation.Caption = "mnuNavCorrelation"
        Me.mnuNavCorrelation.GroupIndex = 1
        Me.mnuNavCorrelation.Id = 4
        Me.mnuNavCorrelation.Name = "mnuNavCorrelation"
        '
        'mnuNavElevation
        '
        Me.mnuNavElevation.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavElevation.Caption = "mnuNavElevation"
        Me.mnuNavElevation.GroupIndex = 1
        Me.mnuNavElevation.Id = 5
        Me.mnuNavElevation.Name = "mnuNavElevation"
        '
        'mnuNavSlope
        '
        Me.mnuNavSlope.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSlope.Caption = "mnuNavSlope"
        Me.mnuNavSlope.GroupIndex = 1
        Me.mnuNavSlope.Id = 6
        Me.mnuNavSlope.Name = "mnuNavSlope"
        '
        'mnuNavInputs
        '
        Me.mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavInputs.Caption = "mnuNavInputs"
        Me.mnuNavInputs.GroupIndex = 1
        Me.mnuNavInputs.Id = 7
        Me.mnuNavInputs.Name = "mnuNavInputs"
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavCorrelation), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavElevation), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSlope)})
        Me.mnuNav.Manager = Me.bmNavigation
        Me.mnuNav.Name = "mnuNav"
        '
        'ucAPSMain
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "ucAPSMain"
        Me.Size = New System.Drawing.Size(555, 642)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.pnlNavigation, 0)
        Me.Controls.SetChildIndex(Me.pnlContent, 0)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuNavCorrelation As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavElevation As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSlope As DevExpress.XtraBars.BarButtonItem
    Private WithEvents bmNavigation As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
End Class
