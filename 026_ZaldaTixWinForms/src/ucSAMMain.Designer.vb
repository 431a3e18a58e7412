Imports DevExpress.XtraEditors.Repository

Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMMain
    Inherits IAnalysisControl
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
        Me.components = New System.ComponentModel.Container()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavGrinding = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavFirstResults = New DevExpress.XtraBars.BarStaticItem()
        Me.mnuNavContinuousShortResults = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavHistogramShort = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavContinuousLongResults = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavHistogramLong = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavFixedResults = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSecondResults = New DevExpress.XtraBars.BarStaticItem()
        Me.mnuNavSecondResultsContinuousShort = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSecondResultsHistogramShort = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSecondResultsContinuousLong = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSecondResultsHistogramLong = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavSecondResultsFixedInterval = New DevExpress.XtraBars.BarButtonItem()
        Me.bmSAM = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarListItem1 = New DevExpress.XtraBars.BarListItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        CType(Me.pnlTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmSAM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Size = New System.Drawing.Size(875, 33)
        '
        'pnlMain
        '
        Me.pnlMain.Size = New System.Drawing.Size(875, 512)
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavGrinding), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavFirstResults, True), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavContinuousShortResults), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavHistogramShort), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavContinuousLongResults), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavHistogramLong), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavFixedResults), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResults, True), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResultsContinuousShort), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResultsHistogramShort), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResultsContinuousLong), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResultsHistogramLong), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavSecondResultsFixedInterval)})
        Me.mnuNav.Manager = Me.bmSAM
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
        'mnuNavGrinding
        '
        Me.mnuNavGrinding.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavGrinding.Caption = "mnuNavGrinding"
        Me.mnuNavGrinding.GroupIndex = 1
        Me.mnuNavGrinding.Id = 1
        Me.mnuNavGrinding.Name = "mnuNavGrinding"
        '
        'mnuNavFirstResults
        '
        Me.mnuNavFirstResults.Caption = "mnuNavFirstResults"
        Me.mnuNavFirstResults.Id = 10
        Me.mnuNavFirstResults.Name = "mnuNavFirstResults"
        Me.mnuNavFirstResults.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'mnuNavContinuousShortResults
        '
        Me.mnuNavContinuousShortResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavContinuousShortResults.Caption = "mnuNavContinuousShortResults"
        Me.mnuNavContinuousShortResults.GroupIndex = 1
        Me.mnuNavContinuousShortResults.Id = 2
        Me.mnuNavContinuousShortResults.Name = "mnuNavContinuousShortResults"
        '
        'mnuNavHistogramShort
        '
        Me.mnuNavHistogramShort.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavHistogramShort.Caption = "mnuNavHistogramShort"
        Me.mnuNavHistogramShort.GroupIndex = 1
        Me.mnuNavHistogramShort.Id = 6
        Me.mnuNavHistogramShort.Name = "mnuNavHistogramShort"
        '
        'mnuNavContinuousLongResults
        '
        Me.mnuNavContinuousLongResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavContinuousLongResults.Caption = "mnuNavContinuousLongResults"
        Me.mnuNavContinuousLongResults.GroupIndex = 1
        Me.mnuNavContinuousLongResults.Id = 4
        Me.mnuNavContinuousLongResults.Name = "mnuNavContinuousLongResults"
        '
        'mnuNavHistogramLong
        '
        Me.mnuNavHistogramLong.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavHistogramLong.Caption = "mnuNavHistogramLong"
        Me.mnuNavHistogramLong.GroupIndex = 1
        Me.mnuNavHistogramLong.Id = 7
        Me.mnuNavHistogramLong.Name = "mnuNavHistogramLong"
        '
        'mnuNavFixedResults
        '
        Me.mnuNavFixedResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavFixedResults.Caption = "mnuNavFixedResults"
        Me.mnuNavFixedResults.GroupIndex = 1
        Me.mnuNavFixedResults.Id = 5
        Me.mnuNavFixedResults.Name = "mnuNavFixedResults"
        '
        'mnuNavSecondResults
        '
        Me.mnuNavSecondResults.Caption = "mnuNavSecondResults"
        Me.mnuNavSecondResults.Id = 11
        Me.mnuNavSecondResults.Name = "mnuNavSecondResults"
        Me.mnuNavSecondResults.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'mnuNavSecondResultsContinuousShort
        '
        Me.mnuNavSecondResultsContinuousShort.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSecondResultsContinuousShort.Caption = "mnuNavSecondResultsContinuousShort"
        Me.mnuNavSecondResultsContinuousShort.GroupIndex = 1
        Me.mnuNavSecondResultsContinuousShort.Id = 12
        Me.mnuNavSecondResultsContinuousShort.Name = "mnuNavSecondResultsContinuousShort"
        '
        'mnuNavSecondResultsHistogramShort
        '
        Me.mnuNavSecondResultsHistogramShort.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSecondResultsHistogramShort.Caption = "mnuNavSecondResultsHistogramShort"
        Me.mnuNavSecondResultsHistogramShort.GroupIndex = 1
        Me.mnuNavSecondResultsHistogramShort.Id = 13
        Me.mnuNavSecondResultsHistogramShort.Name = "mnuNavSecondResultsHistogramShort"
        '
        'mnuNavSecondResultsContinuousLong
        '
        Me.mnuNavSecondResultsContinuousLong.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSecondResultsContinuousLong.Caption = "mnuNavSecondResultsContinuousLong"
        Me.mnuNavSecondResultsContinuousLong.GroupIndex = 1
        Me.mnuNavSecondResultsContinuousLong.Id = 14
        Me.mnuNavSecondResultsContinuousLong.Name = "mnuNavSecondResultsContinuousLong"
        '
        'mnuNavSecondResultsHistogramLong
        '
        Me.mnuNavSecondResultsHistogramLong.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSecondResultsHistogramLong.Caption = "mnuNavSecondResultsHistogramLong"
        Me.mnuNavSecondResultsHistogramLong.GroupIndex = 1
        Me.mnuNavSecondResultsHistogramLong.Id = 15
        Me.mnuNavSecondResultsHistogramLong.Name = "mnuNavSecondResultsHistogramLong"
        '
        'mnuNavSecondResultsFixedInterval
        '
        Me.mnuNavSecondResultsFixedInterval.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavSecondResultsFixedInterval.Caption = "mnuNavSecondResultsFixedInterval"
        Me.mnuNavSecondResultsFixedInterval.GroupIndex = 1
        Me.mnuNavSecondResultsFixedInterval.Id = 16
        Me.mnuNavSecondResultsFixedInterval.Name = "mnuNavSecondResultsFixedInterval"
        '
        'bmSAM
        '
        Me.bmSAM.DockControls.Add(Me.barDockControlTop)
        Me.bmSAM.DockControls.Add(Me.barDockControlBottom)
        Me.bmSAM.DockControls.Add(Me.barDockControlLeft)
        Me.bmSAM.DockControls.Add(Me.barDockControlRight)
        Me.bmSAM.Form = Me
        Me.bmSAM.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavInputs, Me.mnuNavGrinding, Me.mnuNavContinuousShortResults, Me.mnuNavContinuousLongResults, Me.mnuNavFixedResults, Me.mnuNavHistogramShort, Me.mnuNavHistogramLong, Me.BarListItem1, Me.BarStaticItem1, Me.mnuNavFirstResults, Me.mnuNavSecondResults, Me.mnuNavSecondResultsContinuousShort, Me.mnuNavSecondResultsHistogramShort, Me.mnuNavSecondResultsContinuousLong, Me.mnuNavSecondResultsHistogramLong, Me.mnuNavSecondResultsFixedInterval})
        Me.bmSAM.MaxItemId = 17
        Me.bmSAM.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 567)
        Me.barDockControlBottom.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 567)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(875, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 567)
        '
        'BarListItem1
        '
        Me.BarListItem1.Caption = "BarListItem1"
        Me.BarListItem1.Id = 8
        Me.BarListItem1.Name = "BarListItem1"
        '
        'BarStaticItem1
        '
        Me.BarStaticItem1.Caption = "Results:"
        Me.BarStaticItem1.Id = 9
        Me.BarStaticItem1.Name = "BarStaticItem1"
        Me.BarStaticItem1.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'ucSAMMain
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucSAMMain"
        Me.Size = New System.Drawing.Size(875, 567)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.pnlTop, 0)
        Me.Controls.SetChildIndex(Me.pnlMain, 0)
        CType(Me.pnlTop, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents RepositoryItemTextEdit1 As RepositoryItemTextEdit
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavGrinding As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavContinuousShortResults As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavContinuousLongResults As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavFixedResults As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavHistogramShort As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavHistogramLong As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarListItem1 As DevExpress.XtraBars.BarListItem
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Private WithEvents mnuNavFirstResults As DevExpress.XtraBars.BarStaticItem
    Private WithEvents mnuNavSecondResults As DevExpress.XtraBars.BarStaticItem
    Private WithEvents mnuNavSecondResultsContinuousShort As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSecondResultsHistogramShort As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSecondResultsContinuousLong As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSecondResultsHistogramLong As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavSecondResultsFixedInterval As DevExpress.XtraBars.BarButtonItem
End Class

End Namespace
