Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend NotInheritable Class ucPCMain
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
        Me.bmNavigation = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.mnuNavResultsSummary = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavResultsDetails = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuNav = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.ssAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bmNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ssAnalysis
        '
        Me.ssAnalysis.Size = New System.Drawing.Size(555, 33)
        '
        'tlpWorkArea
        '
        Me.tlpWorkArea.Size = New System.Drawing.Size(555, 535)
        '
        'bmNavigation
        '
        Me.bmNavigation.DockControls.Add(Me.barDockControlTop)
        Me.bmNavigation.DockControls.Add(Me.barDockControlBottom)
        Me.bmNavigation.DockControls.Add(Me.barDockControlLeft)
        Me.bmNavigation.DockControls.Add(Me.barDockControlRight)
        Me.bmNavigation.Form = Me
        Me.bmNavigation.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuNavResultsSummary, Me.mnuNavResultsDetails, Me.mnuNavInputs})
        Me.bmNavigation.MaxItemId = 11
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
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 590)
        Me.barDockControlBottom.Size = New System.Drawing.Size(555, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 590)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(555, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 590)
        '
        'mnuNavResultsSummary
        '
        Me.mnuNavResultsSummary.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavResultsSummary.Caption = "Results &Summary"
        Me.mnuNavResultsSummary.GroupIndex = 1
        Me.mnuNavResultsSummary.Id = 5
        Me.mnuNavResultsSummary.Name = "Results &Summary"
        '
        'mnuNavResultsDetails
        '
        Me.mnuNavResultsDetails.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavResultsDetails.Caption = "Results &Details"
        Me.mnuNavResultsDetails.GroupIndex = 1
        Me.mnuNavResultsDetails.Id = 6
        Me.mnuNavResultsDetails.Name = "Results &Details"
        '
        'mnuNavInputs
        '
        Me.mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.mnuNavInputs.Caption = "&Inputs"
        Me.mnuNavInputs.GroupIndex = 1
        Me.mnuNavInputs.Id = 7
        Me.mnuNavInputs.Name = "&Inputs"
        '
        'mnuNav
        '
        Me.mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavResultsSummary), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuNavResultsDetails)})
        Me.mnuNav.Manager = Me.bmNavigation
        Me.mnuNav.Name = "mnuNav"
        '
        'ucPCMain
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucPCMain"
        Me.Size = New System.Drawing.Size(555, 590)
        Me.Controls.SetChildIndex(Me.barDockControlTop, 0)
        Me.Controls.SetChildIndex(Me.barDockControlBottom, 0)
        Me.Controls.SetChildIndex(Me.barDockControlRight, 0)
        Me.Controls.SetChildIndex(Me.barDockControlLeft, 0)
        Me.Controls.SetChildIndex(Me.ssAnalysis, 0)
        Me.Controls.SetChildIndex(Me.tlpWorkArea, 0)
        CType(Me.ssAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bmNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuNav, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents bmNavigation As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNavResultsSummary As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavResultsDetails As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu

End Class
End Namespace
