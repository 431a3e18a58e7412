<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWheelOffsets
    Inherits DevExpress.XtraEditors.XtraForm

    ' The following procedure overrides the Dispose method
    ' to clean-up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            moOffsetsTable?.Dispose()
            components?.Dispose()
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
        Me.lblWheelCount = New System.Windows.Forms.Label()
        Me.grdOffsets = New ZaldaTix.WinForms.DXGridEx()
        Me.grdOffsetsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtOffset = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.picDiagram = New DevExpress.XtraEditors.PictureEdit()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.ddWheelCount = New ZaldaTix.WinForms.DXComboBox3()
        CType(Me.grdOffsets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdOffsetsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDiagram.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddWheelCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblWheelCount
        '
        Me.lblWheelCount.AutoSize = True
        Me.lblWheelCount.Location = New System.Drawing.Point(12, 15)
        Me.lblWheelCount.Name = "lblWheelCount"
        Me.lblWheelCount.Size = New System.Drawing.Size(76, 13)
        Me.lblWheelCount.TabIndex = 0
        Me.lblWheelCount.Text = "lblWheelCount"
        '
        'grdOffsets
        '
        Me.grdOffsets.AllowCopy = True
        Me.grdOffsets.AllowPaste = False
        Me.grdOffsets.Location = New System.Drawing.Point(12, 38)
        Me.grdOffsets.MainView = Me.grdOffsetsView
        Me.grdOffsets.Name = "grdOffsets"
        Me.grdOffsets.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.txtOffset})
        Me.grdOffsets.Size = New System.Drawing.Size(172, 248)
        Me.grdOffsets.TabIndex = 2
        Me.grdOffsets.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdOffsetsView})
        '
        'grdOffsetsView
        '
        Me.grdOffsetsView.GridControl = Me.grdOffsets
        Me.grdOffsetsView.Name = "grdOffsetsView"
        Me.grdOffsetsView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.Click
        Me.grdOffsetsView.OptionsCustomization.AllowColumnMoving = False
        Me.grdOffsetsView.OptionsCustomization.AllowColumnResizing = False
        Me.grdOffsetsView.OptionsCustomization.AllowFilter = False
        Me.grdOffsetsView.OptionsCustomization.AllowGroup = False
        Me.grdOffsetsView.OptionsCustomization.AllowSort = False
        Me.grdOffsetsView.OptionsFind.AllowFindPanel = False
        Me.grdOffsetsView.OptionsMenu.EnableColumnMenu = False
        Me.grdOffsetsView.OptionsNavigation.EnterMoveNextColumn = True
        Me.grdOffsetsView.OptionsNavigation.UseTabKey = False
        Me.grdOffsetsView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.grdOffsetsView.OptionsView.ShowGroupPanel = False
        Me.grdOffsetsView.OptionsView.ShowIndicator = False
        '
        'txtOffset
        '
        Me.txtOffset.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtOffset.AutoHeight = False
        Me.txtOffset.Mask.EditMask = "#0.00;"
        Me.txtOffset.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtOffset.Mask.UseMaskAsDisplayFormat = True
        Me.txtOffset.Name = "txtOffset"
        '
        'picDiagram
        '
        Me.picDiagram.Location = New System.Drawing.Point(190, 12)
        Me.picDiagram.Name = "picDiagram"
        Me.picDiagram.Properties.AllowFocused = False
        Me.picDiagram.Properties.ReadOnly = True
        Me.picDiagram.Properties.ShowMenu = False
        Me.picDiagram.Size = New System.Drawing.Size(533, 274)
        Me.picDiagram.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(647, 295)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "btnCancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(566, 295)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "btnOK"
        '
        'ddWheelCount
        '
        Me.ddWheelCount.Location = New System.Drawing.Point(114, 12)
        Me.ddWheelCount.Name = "ddWheelCount"
        Me.ddWheelCount.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddWheelCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddWheelCount.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddWheelCount.Size = New System.Drawing.Size(70, 20)
        Me.ddWheelCount.TabIndex = 1
        '
        'frmWheelOffsets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(735, 333)
        Me.ControlBox = False
        Me.Controls.Add(Me.ddWheelCount)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.picDiagram)
        Me.Controls.Add(Me.grdOffsets)
        Me.Controls.Add(Me.lblWheelCount)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWheelOffsets"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmWheelOffsets"
        CType(Me.grdOffsets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdOffsetsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDiagram.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddWheelCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lblWheelCount As Label
    Private WithEvents grdOffsets As DXGridEx
    Private WithEvents grdOffsetsView As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents picDiagram As DevExpress.XtraEditors.PictureEdit
    Private WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ddWheelCount As DXComboBox3
    Private WithEvents txtOffset As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
End Class
