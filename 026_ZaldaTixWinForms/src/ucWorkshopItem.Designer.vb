Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucWorkshopItem
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblStartDate = New DevExpress.XtraEditors.LabelControl()
        Me.lblStopDate = New DevExpress.XtraEditors.LabelControl()
        Me.lnkTitle = New System.Windows.Forms.LinkLabel()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.Controls.Add(Me.TableLayoutPanel1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(480, 181)
        Me.PanelControl1.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblStartDate, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblStopDate, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lnkTitle, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(2, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(476, 177)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'lblStartDate
        '
        Me.lblStartDate.Appearance.Options.UseTextOptions = True
        Me.lblStartDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblStartDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblStartDate.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStartDate.Location = New System.Drawing.Point(3, 3)
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Size = New System.Drawing.Size(164, 13)
        Me.lblStartDate.TabIndex = 0
        Me.lblStartDate.Text = "lblStartDate"
        '
        'lblStopDate
        '
        Me.lblStopDate.Appearance.Options.UseTextOptions = True
        Me.lblStopDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblStopDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblStopDate.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStopDate.Location = New System.Drawing.Point(3, 22)
        Me.lblStopDate.Name = "lblStopDate"
        Me.lblStopDate.Size = New System.Drawing.Size(164, 13)
        Me.lblStopDate.TabIndex = 1
        Me.lblStopDate.Text = "lblStopDate"
        '
        'lnkTitle
        '
        Me.lnkTitle.AutoSize = True
        Me.lnkTitle.Font = New System.Drawing.Font("Arial Nova", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkTitle.Location = New System.Drawing.Point(173, 0)
        Me.lnkTitle.Name = "lnkTitle"
        Me.TableLayoutPanel1.SetRowSpan(Me.lnkTitle, 2)
        Me.lnkTitle.Size = New System.Drawing.Size(61, 19)
        Me.lnkTitle.TabIndex = 2
        Me.lnkTitle.TabStop = True
        Me.lnkTitle.Text = "lnkTitle"
        '
        'ucWorkshopItem
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.PanelControl1)
        Me.DoubleBuffered = True
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucWorkshopItem"
        Me.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Size = New System.Drawing.Size(480, 185)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents TableLayoutPanel1 As TableLayoutPanel
    Private WithEvents lblStartDate As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblStopDate As DevExpress.XtraEditors.LabelControl
    Private WithEvents lnkTitle As LinkLabel
End Class
End Namespace
