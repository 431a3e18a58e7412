<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucOWLMain
    Inherits IAnalysisControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                moFormInputs?.Dispose()
                moFormGrinding?.Dispose()
                moFormResults?.Dispose()
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        components = New ComponentModel.Container()
        mnuNav = New DevExpress.XtraBars.PopupMenu(components)
        mnuNavInputs = New DevExpress.XtraBars.BarButtonItem()
        mnuNavGrinding = New DevExpress.XtraBars.BarButtonItem()
        mnuNavResults = New DevExpress.XtraBars.BarButtonItem()
        bmMain = New DevExpress.XtraBars.BarManager(components)
        barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(pnlNavigation, ComponentModel.ISupportInitialize).BeginInit()
        CType(mnuNav, ComponentModel.ISupportInitialize).BeginInit()
        CType(bmMain, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' mnuNav
        ' 
        mnuNav.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(mnuNavInputs), New DevExpress.XtraBars.LinkPersistInfo(mnuNavGrinding), New DevExpress.XtraBars.LinkPersistInfo(mnuNavResults)})
        mnuNav.Manager = bmMain
        mnuNav.Name = "mnuNav"
        ' 
        ' mnuNavInputs
        ' 
        mnuNavInputs.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        mnuNavInputs.Caption = "mnuNavInputs"
        mnuNavInputs.GroupIndex = 1
        mnuNavInputs.Id = 1
        mnuNavInputs.Name = "mnuNavInputs"
        ' 
        ' mnuNavGrinding
        ' 
        mnuNavGrinding.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        mnuNavGrinding.Caption = "mnuNavGrinding"
        mnuNavGrinding.GroupIndex = 1
        mnuNavGrinding.Id = 0
        mnuNavGrinding.Name = "mnuNavGrinding"
        ' 
        ' mnuNavResults
        ' 
        mnuNavResults.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        mnuNavResults.Caption = "mnuNavResults"
        mnuNavResults.GroupIndex = 1
        mnuNavResults.Id = 2
        mnuNavResults.Name = "mnuNavResults"
        ' 
        ' bmMain
        ' 
        bmMain.DockControls.Add(barDockControlTop)
        bmMain.DockControls.Add(barDockControlBottom)
        bmMain.DockControls.Add(barDockControlLeft)
        bmMain.DockControls.Add(barDockControlRight)
        bmMain.Form = Me
        bmMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {mnuNavGrinding, mnuNavInputs, mnuNavResults})
        bmMain.MaxItemId = 3
        ' 
        ' barDockControlTop
        ' 
        barDockControlTop.CausesValidation = False
        barDockControlTop.Dock = DockStyle.Top
        barDockControlTop.Location = New Point(0, 0)
        barDockControlTop.Size = New Size(535, 0)
        ' 
        ' barDockControlBottom
        ' 
        barDockControlBottom.CausesValidation = False
        barDockControlBottom.Dock = DockStyle.Bottom
        barDockControlBottom.Location = New Point(0, 485)
        barDockControlBottom.Size = New Size(535, 0)
        ' 
        ' barDockControlLeft
        ' 
        barDockControlLeft.CausesValidation = False
        barDockControlLeft.Dock = DockStyle.Left
        barDockControlLeft.Location = New Point(0, 0)
        barDockControlLeft.Size = New Size(0, 485)
        ' 
        ' barDockControlRight
        ' 
        barDockControlRight.CausesValidation = False
        barDockControlRight.Dock = DockStyle.Right
        barDockControlRight.Location = New Point(535, 0)
        barDockControlRight.Size = New Size(0, 485)
        ' 
        ' ucOWLMain
        ' 
        BackColor = Color.White
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(barDockControlLeft)
        Controls.Add(barDockControlRight)
        Controls.Add(barDockControlBottom)
        Controls.Add(barDockControlTop)
        Name = csName
        Controls.SetChildIndex(barDockControlTop, 0)
        Controls.SetChildIndex(barDockControlBottom, 0)
        Controls.SetChildIndex(barDockControlRight, 0)
        Controls.SetChildIndex(barDockControlLeft, 0)
        Controls.SetChildIndex(pnlNavigation, 0)
        Controls.SetChildIndex(pnlContent, 0)
        CType(pnlNavigation, ComponentModel.ISupportInitialize).EndInit()
        CType(mnuNav, ComponentModel.ISupportInitialize).EndInit()
        CType(bmMain, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private WithEvents mnuNav As DevExpress.XtraBars.PopupMenu
    Private WithEvents bmMain As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuNavGrinding As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavInputs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuNavResults As DevExpress.XtraBars.BarButtonItem
End Class
