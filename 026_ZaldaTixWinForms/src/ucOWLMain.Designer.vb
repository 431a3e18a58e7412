#Region "IMPORTS"

' Microsoft
Imports DevExpress.XtraBars

#End Region

Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucOWLMain
  Inherits IAnalysisControl

  'Control overrides dispose to clean up the component list.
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

  'Required by the Control Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Control Designer
  'It can be modified using the Control Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
    Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
    Me.mnuNavGrinding = New DevExpress.XtraBars.BarButtonItem()
    Me.mnuNavResults = New DevExpress.XtraBars.BarButtonItem()
    Me.bmMain = New DevExpress.XtraBars.BarManager(Me.components)
    Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
    Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
    Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
    Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
    CType(Me.pnlAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.bmMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'pnlControl
    '
    Me.pnlControl.Location = New System.Drawing.Point(3, 36)
    Me.pnlControl.Size = New System.Drawing.Size(529, 424)
    '
    'mnuNav
    '
    Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavGrinding), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavResults)})
    Me.mnuNav.Manager = Me.bmMain
    Me.mnuNav.Name = "mnuNav"
    '
    'mnuNavInputs
    '
    Me.mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
    Me.mnuNavInputs.Caption = "mnuNavInputs"
    Me.mnuNavInputs.GroupIndex = 1
    Me.mnuNavInputs.Id = 1
    Me.mnuNavInputs.Name = "mnuNavInputs"
    '
    'mnuNavGrinding
    '
    Me.mnuNavGrinding.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
    Me.mnuNavGrinding.Caption = "mnuNavGrinding"
    Me.mnuNavGrinding.GroupIndex = 1
    Me.mnuNavGrinding.Id = 0
    Me.mnuNavGrinding.Name = "mnuNavGrinding"
    '
    'mnuNavResults
    '
    Me.mnuNavResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
    Me.mnuNavResults.Caption = "mnuNavResults"
    Me.mnuNavResults.GroupIndex = 1
    Me.mnuNavResults.Id = 2
    Me.mnuNavResults.Name = "mnuNavResults"
    '
    'bmMain
    '
    Me.bmMain.DockControls.Add(Me.barDockControlTop)
    Me.bmMain.DockControls.Add(Me.barDockControlBottom)
    Me.bmMain.DockControls.Add(Me.barDockControlLeft)
    Me.bmMain.DockControls.Add(Me.barDockControlRight)
    Me.bmMain.Form = Me
    Me.bmMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavGrinding, Me.mnuNavInputs, Me.mnuNavResults})
    Me.bmMain.MaxItemId = 3
    '
    'barDockControlTop
    '
    Me.barDockControlTop.CausesValidation = False
    Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
    Me.barDockControlTop.Location = New System.Drawing.Point(3, 3)
    Me.barDockControlTop.Size = New System.Drawing.Size(529, 0)
    '
    'barDockControlBottom
    '
    Me.barDockControlBottom.CausesValidation = False
    Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.barDockControlBottom.Location = New System.Drawing.Point(3, 482)
    Me.barDockControlBottom.Size = New System.Drawing.Size(529, 0)
    '
    'barDockControlLeft
    '
    Me.barDockControlLeft.CausesValidation = False
    Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me.barDockControlLeft.Location = New System.Drawing.Point(3, 3)
    Me.barDockControlLeft.Size = New System.Drawing.Size(0, 479)
    '
    'barDockControlRight
    '
    Me.barDockControlRight.CausesValidation = False
    Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
    Me.barDockControlRight.Location = New System.Drawing.Point(532, 3)
    Me.barDockControlRight.Size = New System.Drawing.Size(0, 479)
    '
    'ucOWLMain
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
    Me.Name = "ucOWLMain"
    Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
    Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
    Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
    Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
    Me.Controls.SetChildIndex(Me.pnlAnalysis, 0)
    Me.Controls.SetChildIndex(Me.pnlControl, 0)
    CType(Me.pnlAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.bmMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  ' it will contain the navigation button popup (inputs, grinding, results)
  Private WithEvents mnuNav As PopupMenu
  Private WithEvents bmMain As BarManager
  Friend WithEvents barDockControlTop As BarDockControl
  Friend WithEvents barDockControlBottom As BarDockControl
  Friend WithEvents barDockControlLeft As BarDockControl
  Friend WithEvents barDockControlRight As BarDockControl
  ' this is the grinding navigation button
  Private WithEvents mnuNavGrinding As BarButtonItem
  Private WithEvents mnuNavInputs As BarButtonItem
  Private WithEvents mnuNavResults As BarButtonItem


End Class
End Namespace
