<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class ucSAMMain
    Inherits IAnalysisControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            moFormInputs?.Dispose()
            moFormGrinding?.Dispose()
            moFormFixedResults?.Dispose()
            moFormContinuousResults?.Dispose()
            moFormHistogramResults?.Dispose()
            components?.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer


    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavGrinding = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavShortContinuous1 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavShortContinuous2 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavShortContinuousHistogram1 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavShortContinuousHistogram2 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavLongContinuous1 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavLongContinuous2 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavLongContinuousHistogram1 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavLongContinuousHistogram2 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavFixedInterval1 = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavFixedInterval2 = New DevExpress.XtraBars.BarButtonItem()
        Me.bmSAM = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarListItem1 = New DevExpress.XtraBars.BarListItem()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmSAM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        CType(Me.pnlNavigation, System.Windows.Forms.Control).Size = New System.Drawing.Size(875, 33)
        '
        'pnlContent
        '
        Me.pnlContent.Size = New System.Drawing.Size(875, 512)
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavGrinding), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.mnuNavShortContinuous1, "", True, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavShortContinuousHistogram1), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavShortContinuous2), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavShortContinuousHistogram2), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavLongContinuous1), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavLongContinuousHistogram1), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavLongContinuous2), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavLongContinuousHistogram2), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavFixedInterval1), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavFixedInterval2)})
        Me.mnuNav.Manager = Me.bmSAM
        Me.mnuNav.Name = "mnuNav"
        '
        'mnuNavInputs
        '
        Me.mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavInputs.Caption = "mnuNavInputs"
        CType(Me.mnuNavInputs, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavInputs, DevExpress.XtraBars.BarItem).Id = 0
        CType(Me.mnuNavInputs, DevExpress.XtraBars.BarItem).Name = "mnuNavInputs"
        '
        'mnuNavGrinding
        '
        Me.mnuNavGrinding.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavGrinding.Caption = "mnuNavGrinding"
        CType(Me.mnuNavGrinding, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavGrinding, DevExpress.XtraBars.BarItem).Id = 1
        CType(Me.mnuNavGrinding, DevExpress.XtraBars.BarItem).Name = "mnuNavGrinding"
        '
        'mnuNavShortContinuous1
        '
        Me.mnuNavShortContinuous1.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavShortContinuous1.Caption = "mnuNavShortContinuous1"
        CType(Me.mnuNavShortContinuous1, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavShortContinuous1, DevExpress.XtraBars.BarItem).Id = 2
        CType(Me.mnuNavShortContinuous1, DevExpress.XtraBars.BarItem).Name = "mnuNavShortContinuous1"
        '
        'mnuNavShortContinuous2
        '
        Me.mnuNavShortContinuous2.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavShortContinuous2.Caption = "mnuNavShortContinuous2"
        CType(Me.mnuNavShortContinuous2, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavShortContinuous2, DevExpress.XtraBars.BarItem).Id = 12
        CType(Me.mnuNavShortContinuous2, DevExpress.XtraBars.BarItem).Name = "mnuNavShortContinuous2"
        '
        'mnuNavShortContinuousHistogram1
        '
        Me.mnuNavShortContinuousHistogram1.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavShortContinuousHistogram1.Caption = "mnuNavShortContinuousHistogram1"
        CType(Me.mnuNavShortContinuousHistogram1, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavShortContinuousHistogram1, DevExpress.XtraBars.BarItem).Id = 6
        CType(Me.mnuNavShortContinuousHistogram1, DevExpress.XtraBars.BarItem).Name = "mnuNavShortContinuousHistogram1"
        '
        'mnuNavShortContinuousHistogram2
        '
        Me.mnuNavShortContinuousHistogram2.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavShortContinuousHistogram2.Caption = "mnuNavShortContinuousHistogram2"
        CType(Me.mnuNavShortContinuousHistogram2, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavShortContinuousHistogram2, DevExpress.XtraBars.BarItem).Id = 13
        CType(Me.mnuNavShortContinuousHistogram2, DevExpress.XtraBars.BarItem).Name = "mnuNavShortContinuousHistogram2"
        '
        'mnuNavLongContinuous1
        '
        Me.mnuNavLongContinuous1.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavLongContinuous1.Caption = "mnuNavLongContinuous1"
        CType(Me.mnuNavLongContinuous1, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavLongContinuous1, DevExpress.XtraBars.BarItem).Id = 4
        CType(Me.mnuNavLongContinuous1, DevExpress.XtraBars.BarItem).Name = "mnuNavLongContinuous1"
        '
        'mnuNavLongContinuous2
        '
        Me.mnuNavLongContinuous2.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavLongContinuous2.Caption = "mnuNavLongContinuous2"
        CType(Me.mnuNavLongContinuous2, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavLongContinuous2, DevExpress.XtraBars.BarItem).Id = 14
        CType(Me.mnuNavLongContinuous2, DevExpress.XtraBars.BarItem).Name = "mnuNavLongContinuous2"
        '
        'mnuNavLongContinuousHistogram1
        '
        Me.mnuNavLongContinuousHistogram1.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavLongContinuousHistogram1.Caption = "mnuNavLongContinuousHistogram1"
        CType(Me.mnuNavLongContinuousHistogram1, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavLongContinuousHistogram1, DevExpress.XtraBars.BarItem).Id = 7
        CType(Me.mnuNavLongContinuousHistogram1, DevExpress.XtraBars.BarItem).Name = "mnuNavLongContinuousHistogram1"
        '
        'mnuNavLongContinuousHistogram2
        '
        Me.mnuNavLongContinuousHistogram2.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavLongContinuousHistogram2.Caption = "mnuNavLongContinuousHistogram2"
        CType(Me.mnuNavLongContinuousHistogram2, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavLongContinuousHistogram2, DevExpress.XtraBars.BarItem).Id = 15
        CType(Me.mnuNavLongContinuousHistogram2, DevExpress.XtraBars.BarItem).Name = "mnuNavLongContinuousHistogram2"
        '
        'mnuNavFixedInterval1
        '
        Me.mnuNavFixedInterval1.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavFixedInterval1.Caption = "mnuNavFixedInterval1"
        CType(Me.mnuNavFixedInterval1, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavFixedInterval1, DevExpress.XtraBars.BarItem).Id = 5
        CType(Me.mnuNavFixedInterval1, DevExpress.XtraBars.BarItem).Name = "mnuNavFixedInterval1"
        '
        'mnuNavFixedInterval2
        '
        Me.mnuNavFixedInterval2.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavFixedInterval2.Caption = "mnuNavFixedInterval2"
        CType(Me.mnuNavFixedInterval2, DevExpress.XtraBars.BarBaseButtonItem).GroupIndex = 1
        CType(Me.mnuNavFixedInterval2, DevExpress.XtraBars.BarItem).Id = 16
        CType(Me.mnuNavFixedInterval2, DevExpress.XtraBars.BarItem).Name = "mnuNavFixedInterval2"
        '
        'bmSAM
        '
        Me.bmSAM.DockControls.Add(Me.barDockControlTop)
        Me.bmSAM.DockControls.Add(Me.barDockControlBottom)
        Me.bmSAM.DockControls.Add(Me.barDockControlLeft)
        Me.bmSAM.DockControls.Add(Me.barDockControlRight)
        Me.bmSAM.Form = Me
        Me.bmSAM.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavInputs, Me.mnuNavGrinding, Me.mnuNavShortContinuous1, Me.mnuNavLongContinuous1, Me.mnuNavFixedInterval1, Me.mnuNavShortContinuousHistogram1, Me.mnuNavLongContinuousHistogram1, Me.BarListItem1, Me.mnuNavShortContinuous2, Me.mnuNavShortContinuousHistogram2, Me.mnuNavLongContinuous2, Me.mnuNavLongContinuousHistogram2, Me.mnuNavFixedInterval2})
        Me.bmSAM.MaxItemId = 17
        Me.bmSAM.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        '
        'barDockControlTop
        '
        CType(Me.barDockControlTop, System.Windows.Forms.Control).CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlBottom
        '
        CType(Me.barDockControlBottom, System.Windows.Forms.Control).CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 567)
        Me.barDockControlBottom.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlLeft
        '
        CType(Me.barDockControlLeft, System.Windows.Forms.Control).CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 567)
        '
        'barDockControlRight
        '
        CType(Me.barDockControlRight, System.Windows.Forms.Control).CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(875, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 567)
        '
        'BarListItem1
        '
        Me.BarListItem1.Caption = "BarListItem1"
        CType(Me.BarListItem1, DevExpress.XtraBars.BarItem).Id = 8
        Me.BarListItem1.Name = "BarListItem1"
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'ucSAMMain
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "ucSAMMain"
        Me.Size = New System.Drawing.Size(875, 567)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.pnlNavigation, 0)
        Me.Controls.SetChildIndex(Me.pnlContent, 0)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmSAM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents bmSAM As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavGrinding As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavShortContinuous1 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavLongContinuous1 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavFixedInterval1 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavShortContinuousHistogram1 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavLongContinuousHistogram1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarListItem1 As DevExpress.XtraBars.BarListItem
    Private WithEvents mnuNavShortContinuous2 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavShortContinuousHistogram2 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavLongContinuous2 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavLongContinuousHistogram2 As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavFixedInterval2 As DevExpress.XtraBars.BarButtonItem

End Class
