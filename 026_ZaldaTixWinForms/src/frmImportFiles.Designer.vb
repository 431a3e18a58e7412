Namespace ZaldaTix.WinForms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmImportFiles
        Inherits System.Windows.Forms.Form

        Friend WithEvents wzImport As DevExpress.XtraWizard.WizardControl
        Friend WithEvents pgProgress As DevExpress.XtraWizard.WizardPage
        Friend WithEvents pgInputs As DevExpress.XtraWizard.WizardPage
        Friend WithEvents pgResults As DevExpress.XtraWizard.WizardPage
        Friend WithEvents lblProgress As DevExpress.XtraEditors.LabelControl
        Friend WithEvents picProgress As System.Windows.Forms.PictureBox
        Friend WithEvents bwImport As System.ComponentModel.BackgroundWorker
        Friend WithEvents lblSampleIntervalUnit As DevExpress.XtraEditors.LabelControl
        Friend WithEvents ddSampleIntervalUnit As LORDATIX.UI.Win.DXComboBox3
        Friend WithEvents lblElevationUnit As DevExpress.XtraEditors.LabelControl
        Friend WithEvents udDataStartRow As DevExpress.XtraEditors.SpinEdit
        Friend WithEvents ddElevationUnit As LORDATIX.UI.Win.DXComboBox3
        Friend WithEvents lblDataStartRow As DevExpress.XtraEditors.LabelControl
        Friend WithEvents txtSampleInterval As DevExpress.XtraEditors.TextEdit
        Friend WithEvents lblSampleInterval As DevExpress.XtraEditors.LabelControl
        Friend WithEvents grdFilePreview As LORDATIX.UI.Win.DXGridEx
        Friend WithEvents gvFilePreview As DevExpress.XtraGrid.Views.Grid.GridView
        Friend WithEvents lblResults As DevExpress.XtraEditors.LabelControl
        Friend WithEvents lblDecimalSymbol As DevExpress.XtraEditors.LabelControl
        Friend WithEvents ddDecimalSymbol As LORDATIX.UI.Win.DXComboBox3
        Friend WithEvents lblFile As DevExpress.XtraEditors.LabelControl
        Friend WithEvents ddFile As LORDATIX.UI.Win.DXComboBox3
        Friend WithEvents grdColumnTypes As LORDATIX.UI.Win.DXGridEx
        Friend WithEvents gvColumnTypes As DevExpress.XtraGrid.Views.Grid.GridView
        Friend WithEvents ddColumnType As DevExpress.XtraEditors.Repository.RepositoryItemComboBox

        ''' <summary>
        ''' Releases the unmanaged resources used by the Control and its child controls and optionally releases the managed resources.
        ''' </summary>
        ''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then components.Dispose()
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
            Me.wzImport = New DevExpress.XtraWizard.WizardControl()
            Me.pgInputs = New DevExpress.XtraWizard.WizardPage()
            Me.grdColumnTypes = New LORDATIX.UI.Win.DXGridEx()
            Me.gvColumnTypes = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.ddColumnType = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
            Me.lblFile = New DevExpress.XtraEditors.LabelControl()
            Me.ddFile = New LORDATIX.UI.Win.DXComboBox3()
            Me.lblDecimalSymbol = New DevExpress.XtraEditors.LabelControl()
            Me.ddDecimalSymbol = New LORDATIX.UI.Win.DXComboBox3()
            Me.grdFilePreview = New LORDATIX.UI.Win.DXGridEx()
            Me.gvFilePreview = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.lblSampleIntervalUnit = New DevExpress.XtraEditors.LabelControl()
            Me.ddSampleIntervalUnit = New LORDATIX.UI.Win.DXComboBox3()
            Me.lblElevationUnit = New DevExpress.XtraEditors.LabelControl()
            Me.udDataStartRow = New DevExpress.XtraEditors.SpinEdit()
            Me.ddElevationUnit = New LORDATIX.UI.Win.DXComboBox3()
            Me.lblDataStartRow = New DevExpress.XtraEditors.LabelControl()
            Me.txtSampleInterval = New DevExpress.XtraEditors.TextEdit()
            Me.lblSampleInterval = New DevExpress.XtraEditors.LabelControl()
            Me.pgProgress = New DevExpress.XtraWizard.WizardPage()
            Me.lblProgress = New DevExpress.XtraEditors.LabelControl()
            Me.picProgress = New System.Windows.Forms.PictureBox()
            Me.pgResults = New DevExpress.XtraWizard.WizardPage()
            Me.lblResults = New DevExpress.XtraEditors.LabelControl()
            Me.bwImport = New System.ComponentModel.BackgroundWorker()
            CType(Me.wzImport, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.wzImport.SuspendLayout()
            Me.pgInputs.SuspendLayout()
            CType(Me.grdColumnTypes, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.gvColumnTypes, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddColumnType, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddDecimalSymbol.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.grdFilePreview, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.gvFilePreview, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddSampleIntervalUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.udDataStartRow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddElevationUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSampleInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pgProgress.SuspendLayout()
            CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pgResults.SuspendLayout()
            Me.SuspendLayout()
            '
            'wzImport
            '
            Me.wzImport.AllowTransitionAnimation = False
            Me.wzImport.Controls.Add(Me.pgInputs)
            Me.wzImport.Controls.Add(Me.pgProgress)
            Me.wzImport.Controls.Add(Me.pgResults)
            Me.wzImport.Dock = System.Windows.Forms.DockStyle.Fill
            Me.wzImport.Location = New System.Drawing.Point(0, 0)
            Me.wzImport.Name = "wzImport"
            Me.wzImport.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.pgInputs, Me.pgProgress, Me.pgResults})
            Me.wzImport.Size = New System.Drawing.Size(584, 484)
            '
            'pgInputs
            '
            Me.pgInputs.Controls.Add(Me.grdColumnTypes)
            Me.pgInputs.Controls.Add(Me.lblFile)
            Me.pgInputs.Controls.Add(Me.ddFile)
            Me.pgInputs.Controls.Add(Me.lblDecimalSymbol)
            Me.pgInputs.Controls.Add(Me.ddDecimalSymbol)
            Me.pgInputs.Controls.Add(Me.grdFilePreview)
            Me.pgInputs.Controls.Add(Me.lblSampleIntervalUnit)
            Me.pgInputs.Controls.Add(Me.ddSampleIntervalUnit)
            Me.pgInputs.Controls.Add(Me.lblElevationUnit)
            Me.pgInputs.Controls.Add(Me.udDataStartRow)
            Me.pgInputs.Controls.Add(Me.ddElevationUnit)
            Me.pgInputs.Controls.Add(Me.lblDataStartRow)
            Me.pgInputs.Controls.Add(Me.txtSampleInterval)
            Me.pgInputs.Controls.Add(Me.lblSampleInterval)
            Me.pgInputs.DescriptionText = ""
            Me.pgInputs.Name = "pgInputs"
            Me.pgInputs.Size = New System.Drawing.Size(552, 339)
            Me.pgInputs.Text = "pgInputs"
            '
            'grdColumnTypes
            '
            Me.grdColumnTypes.AllowCopy = False
            Me.grdColumnTypes.AllowPaste = False
            Me.grdColumnTypes.Location = New System.Drawing.Point(298, 3)
            Me.grdColumnTypes.MainView = Me.gvColumnTypes
            Me.grdColumnTypes.Name = "grdColumnTypes"
            Me.grdColumnTypes.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ddColumnType})
            Me.grdColumnTypes.Size = New System.Drawing.Size(251, 150)
            Me.grdColumnTypes.TabIndex = 13
            Me.grdColumnTypes.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvColumnTypes})
            '
            'gvColumnTypes
            '
            Me.gvColumnTypes.GridControl = Me.grdColumnTypes
            Me.gvColumnTypes.Name = "gvColumnTypes"
            Me.gvColumnTypes.OptionsBehavior.AutoPopulateColumns = False
            Me.gvColumnTypes.OptionsCustomization.AllowColumnMoving = False
            Me.gvColumnTypes.OptionsCustomization.AllowFilter = False
            Me.gvColumnTypes.OptionsCustomization.AllowSort = False
            Me.gvColumnTypes.OptionsFind.AllowFindPanel = False
            Me.gvColumnTypes.OptionsMenu.EnableColumnMenu = False
            Me.gvColumnTypes.OptionsNavigation.UseTabKey = False
            Me.gvColumnTypes.OptionsSelection.EnableAppearanceFocusedRow = False
            Me.gvColumnTypes.OptionsView.ShowGroupPanel = False
            Me.gvColumnTypes.OptionsView.ShowIndicator = False
            Me.gvColumnTypes.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
            '
            'ddColumnType
            '
            Me.ddColumnType.AutoHeight = False
            Me.ddColumnType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ddColumnType.DropDownRows = 8
            Me.ddColumnType.Name = "ddColumnType"
            Me.ddColumnType.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            '
            'lblFile
            '
            Me.lblFile.Location = New System.Drawing.Point(3, 6)
            Me.lblFile.Name = "lblFile"
            Me.lblFile.Size = New System.Drawing.Size(26, 13)
            Me.lblFile.TabIndex = 0
            Me.lblFile.Text = "lblFile"
            '
            'ddFile
            '
            Me.ddFile.Location = New System.Drawing.Point(92, 3)
            Me.ddFile.Name = "ddFile"
            Me.ddFile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
            Me.ddFile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ddFile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Me.ddFile.Size = New System.Drawing.Size(200, 20)
            Me.ddFile.TabIndex = 1
            '
            'lblDecimalSymbol
            '
            Me.lblDecimalSymbol.Location = New System.Drawing.Point(3, 110)
            Me.lblDecimalSymbol.Name = "lblDecimalSymbol"
            Me.lblDecimalSymbol.Size = New System.Drawing.Size(80, 13)
            Me.lblDecimalSymbol.TabIndex = 8
            Me.lblDecimalSymbol.Text = "lblDecimalSymbol"
            '
            'ddDecimalSymbol
            '
            Me.ddDecimalSymbol.Location = New System.Drawing.Point(192, 107)
            Me.ddDecimalSymbol.Name = "ddDecimalSymbol"
            Me.ddDecimalSymbol.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
            Me.ddDecimalSymbol.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ddDecimalSymbol.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Me.ddDecimalSymbol.Size = New System.Drawing.Size(100, 20)
            Me.ddDecimalSymbol.TabIndex = 9
            '
            'grdFilePreview
            '
            Me.grdFilePreview.AllowCopy = False
            Me.grdFilePreview.AllowPaste = False
            Me.grdFilePreview.Location = New System.Drawing.Point(3, 159)
            Me.grdFilePreview.MainView = Me.gvFilePreview
            Me.grdFilePreview.Name = "grdFilePreview"
            Me.grdFilePreview.Size = New System.Drawing.Size(546, 177)
            Me.grdFilePreview.TabIndex = 12
            Me.grdFilePreview.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvFilePreview})
            '
            'gvFilePreview
            '
            Me.gvFilePreview.GridControl = Me.grdFilePreview
            Me.gvFilePreview.Name = "gvFilePreview"
            Me.gvFilePreview.OptionsBehavior.Editable = False
            Me.gvFilePreview.OptionsBehavior.ReadOnly = True
            Me.gvFilePreview.OptionsFind.AllowFindPanel = False
            Me.gvFilePreview.OptionsNavigation.UseTabKey = False
            Me.gvFilePreview.OptionsSelection.EnableAppearanceFocusedRow = False
            Me.gvFilePreview.OptionsView.ShowColumnHeaders = False
            Me.gvFilePreview.OptionsView.ShowGroupPanel = False
            '
            'lblSampleIntervalUnit
            '
            Me.lblSampleIntervalUnit.Location = New System.Drawing.Point(3, 58)
            Me.lblSampleIntervalUnit.Name = "lblSampleIntervalUnit"
            Me.lblSampleIntervalUnit.Size = New System.Drawing.Size(101, 13)
            Me.lblSampleIntervalUnit.TabIndex = 4
            Me.lblSampleIntervalUnit.Text = "lblSampleIntervalUnit"
            '
            'ddSampleIntervalUnit
            '
            Me.ddSampleIntervalUnit.Location = New System.Drawing.Point(192, 55)
            Me.ddSampleIntervalUnit.Name = "ddSampleIntervalUnit"
            Me.ddSampleIntervalUnit.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
            Me.ddSampleIntervalUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ddSampleIntervalUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Me.ddSampleIntervalUnit.Size = New System.Drawing.Size(100, 20)
            Me.ddSampleIntervalUnit.TabIndex = 5
            '
            'lblElevationUnit
            '
            Me.lblElevationUnit.Location = New System.Drawing.Point(3, 84)
            Me.lblElevationUnit.Name = "lblElevationUnit"
            Me.lblElevationUnit.Size = New System.Drawing.Size(73, 13)
            Me.lblElevationUnit.TabIndex = 6
            Me.lblElevationUnit.Text = "lblElevationUnit"
            '
            'udDataStartRow
            '
            Me.udDataStartRow.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
            Me.udDataStartRow.Location = New System.Drawing.Point(192, 133)
            Me.udDataStartRow.Name = "udDataStartRow"
            Me.udDataStartRow.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
            Me.udDataStartRow.Properties.IsFloatValue = False
            Me.udDataStartRow.Properties.Mask.EditMask = "d"
            Me.udDataStartRow.Properties.MaxValue = New Decimal(New Integer() {1, 0, 0, 0})
            Me.udDataStartRow.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
            Me.udDataStartRow.Size = New System.Drawing.Size(100, 20)
            Me.udDataStartRow.TabIndex = 11
            '
            'ddElevationUnit
            '
            Me.ddElevationUnit.Location = New System.Drawing.Point(192, 81)
            Me.ddElevationUnit.Name = "ddElevationUnit"
            Me.ddElevationUnit.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
            Me.ddElevationUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ddElevationUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Me.ddElevationUnit.Size = New System.Drawing.Size(100, 20)
            Me.ddElevationUnit.TabIndex = 7
            '
            'lblDataStartRow
            '
            Me.lblDataStartRow.Location = New System.Drawing.Point(3, 136)
            Me.lblDataStartRow.Name = "lblDataStartRow"
            Me.lblDataStartRow.Size = New System.Drawing.Size(78, 13)
            Me.lblDataStartRow.TabIndex = 10
            Me.lblDataStartRow.Text = "lblDataStartRow"
            '
            'txtSampleInterval
            '
            Me.txtSampleInterval.Location = New System.Drawing.Point(192, 29)
            Me.txtSampleInterval.Name = "txtSampleInterval"
            Me.txtSampleInterval.Properties.Appearance.Options.UseTextOptions = True
            Me.txtSampleInterval.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Me.txtSampleInterval.Size = New System.Drawing.Size(100, 20)
            Me.txtSampleInterval.TabIndex = 3
            '
            'lblSampleInterval
            '
            Me.lblSampleInterval.Location = New System.Drawing.Point(3, 32)
            Me.lblSampleInterval.Name = "lblSampleInterval"
            Me.lblSampleInterval.Size = New System.Drawing.Size(82, 13)
            Me.lblSampleInterval.TabIndex = 2
            Me.lblSampleInterval.Text = "lblSampleInterval"
            '
            'pgProgress
            '
            Me.pgProgress.AllowBack = False
            Me.pgProgress.AllowCancel = False
            Me.pgProgress.AllowNext = False
            Me.pgProgress.Controls.Add(Me.lblProgress)
            Me.pgProgress.Controls.Add(Me.picProgress)
            Me.pgProgress.DescriptionText = ""
            Me.pgProgress.Name = "pgProgress"
            Me.pgProgress.Size = New System.Drawing.Size(552, 339)
            Me.pgProgress.Text = "pgProgress"
            '
            'lblProgress
            '
            Me.lblProgress.Location = New System.Drawing.Point(290, 112)
            Me.lblProgress.Name = "lblProgress"
            Me.lblProgress.Size = New System.Drawing.Size(52, 13)
            Me.lblProgress.TabIndex = 5
            Me.lblProgress.Text = "lblProgress"
            '
            'picProgress
            '
            Me.picProgress.BackColor = System.Drawing.Color.White
            Me.picProgress.Image = My.Resources.progress
            Me.picProgress.InitialImage = Nothing
            Me.picProgress.Location = New System.Drawing.Point(183, 112)
            Me.picProgress.Name = "picProgress"
            Me.picProgress.Size = New System.Drawing.Size(100, 100)
            Me.picProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.picProgress.TabIndex = 4
            Me.picProgress.TabStop = False
            '
            'pgResults
            '
            Me.pgResults.Controls.Add(Me.lblResults)
            Me.pgResults.DescriptionText = ""
            Me.pgResults.Name = "pgResults"
            Me.pgResults.Size = New System.Drawing.Size(552, 339)
            Me.pgResults.Text = "pgResults"
            '
            'lblResults
            '
            Me.lblResults.Location = New System.Drawing.Point(4, 4)
            Me.lblResults.Name = "lblResults"
            Me.lblResults.Size = New System.Drawing.Size(45, 13)
            Me.lblResults.TabIndex = 0
            Me.lblResults.Text = "lblResults"
            '
            'frmImportFiles
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(584, 484)
            Me.ControlBox = False
            Me.Controls.Add(Me.wzImport)
            Me.DoubleBuffered = True
            Me.Name = "frmImportFiles"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            CType(Me.wzImport, System.ComponentModel.ISupportInitialize).EndInit()
            Me.wzImport.ResumeLayout(False)
            Me.pgInputs.ResumeLayout(False)
            Me.pgInputs.PerformLayout()
            CType(Me.grdColumnTypes, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gvColumnTypes, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddColumnType, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddDecimalSymbol.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.grdFilePreview, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gvFilePreview, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddSampleIntervalUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.udDataStartRow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddElevationUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSampleInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pgProgress.ResumeLayout(False)
            Me.pgProgress.PerformLayout()
            CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pgResults.ResumeLayout(False)
            Me.pgResults.PerformLayout()
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
