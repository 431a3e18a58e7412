Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucHome
    Inherits ZaldaTix.WinForms.IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            moFileOpening.Dispose()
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
        Me.grpOnline = New DevExpress.XtraEditors.GroupControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlWorkshops = New System.Windows.Forms.Panel()
        Me.lblNews = New DevExpress.XtraEditors.LabelControl()
        Me.lblWorkshops = New DevExpress.XtraEditors.LabelControl()
        Me.pnlNews = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlGettingStarted = New DevExpress.XtraEditors.PanelControl()
        Me.grpRecentProjects = New DevExpress.XtraEditors.GroupControl()
        Me.pnlRecentProjects = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlRecover = New DevExpress.XtraEditors.PanelControl()
        Me.lnkRecover = New System.Windows.Forms.LinkLabel()
        CType(Me.grpOnline, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOnline.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pnlGettingStarted, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlGettingStarted.SuspendLayout()
        CType(Me.grpRecentProjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRecentProjects.SuspendLayout()
        CType(Me.pnlRecover, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRecover.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpOnline
        '
        Me.grpOnline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpOnline.Appearance.BackColor = System.Drawing.Color.White
        Me.grpOnline.Appearance.Options.UseBackColor = True
        Me.grpOnline.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOnline.AppearanceCaption.Options.UseFont = True
        Me.grpOnline.Controls.Add(Me.TableLayoutPanel1)
        Me.grpOnline.Location = New System.Drawing.Point(321, 0)
        Me.grpOnline.Name = "grpOnline"
        Me.grpOnline.Size = New System.Drawing.Size(306, 508)
        Me.grpOnline.TabIndex = 8
        Me.grpOnline.Text = "grpOnline"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.pnlWorkshops, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblNews, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblWorkshops, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlNews, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(2, 33)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(302, 473)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'pnlWorkshops
        '
        Me.pnlWorkshops.AutoScroll = True
        Me.pnlWorkshops.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWorkshops.Location = New System.Drawing.Point(0, 48)
        Me.pnlWorkshops.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlWorkshops.Name = "pnlWorkshops"
        Me.pnlWorkshops.Size = New System.Drawing.Size(302, 425)
        Me.pnlWorkshops.TabIndex = 4
        '
        'lblNews
        '
        Me.lblNews.Appearance.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNews.Location = New System.Drawing.Point(3, 3)
        Me.lblNews.Name = "lblNews"
        Me.lblNews.Size = New System.Drawing.Size(61, 18)
        Me.lblNews.TabIndex = 0
        Me.lblNews.Text = "lblNews"
        '
        'lblWorkshops
        '
        Me.lblWorkshops.Appearance.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorkshops.Location = New System.Drawing.Point(3, 27)
        Me.lblWorkshops.Name = "lblWorkshops"
        Me.lblWorkshops.Size = New System.Drawing.Size(102, 18)
        Me.lblWorkshops.TabIndex = 1
        Me.lblWorkshops.Text = "lblWorkshops"
        '
        'pnlNews
        '
        Me.pnlNews.AutoScroll = True
        Me.pnlNews.AutoSize = True
        Me.pnlNews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNews.Location = New System.Drawing.Point(0, 24)
        Me.pnlNews.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlNews.Name = "pnlNews"
        Me.pnlNews.Size = New System.Drawing.Size(302, 1)
        Me.pnlNews.TabIndex = 3
        '
        'pnlGettingStarted
        '
        Me.pnlGettingStarted.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlGettingStarted.Controls.Add(Me.grpRecentProjects)
        Me.pnlGettingStarted.Controls.Add(Me.pnlRecover)
        Me.pnlGettingStarted.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlGettingStarted.Location = New System.Drawing.Point(0, 0)
        Me.pnlGettingStarted.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnlGettingStarted.Name = "pnlGettingStarted"
        Me.pnlGettingStarted.Size = New System.Drawing.Size(317, 508)
        Me.pnlGettingStarted.TabIndex = 9
        '
        'grpRecentProjects
        '
        Me.grpRecentProjects.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpRecentProjects.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpRecentProjects.AppearanceCaption.Options.UseFont = True
        Me.grpRecentProjects.Controls.Add(Me.pnlRecentProjects)
        Me.grpRecentProjects.Location = New System.Drawing.Point(0, 0)
        Me.grpRecentProjects.Margin = New System.Windows.Forms.Padding(0)
        Me.grpRecentProjects.Name = "grpRecentProjects"
        Me.grpRecentProjects.Size = New System.Drawing.Size(317, 483)
        Me.grpRecentProjects.TabIndex = 1
        Me.grpRecentProjects.Text = "grpRecentProjects"
        '
        'pnlRecentProjects
        '
        Me.pnlRecentProjects.AutoScroll = True
        Me.pnlRecentProjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRecentProjects.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlRecentProjects.Location = New System.Drawing.Point(2, 33)
        Me.pnlRecentProjects.Name = "pnlRecentProjects"
        Me.pnlRecentProjects.Size = New System.Drawing.Size(313, 448)
        Me.pnlRecentProjects.TabIndex = 0
        Me.pnlRecentProjects.WrapContents = False
        '
        'pnlRecover
        '
        Me.pnlRecover.AutoSize = True
        Me.pnlRecover.Controls.Add(Me.lnkRecover)
        Me.pnlRecover.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlRecover.Location = New System.Drawing.Point(0, 485)
        Me.pnlRecover.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRecover.Name = "pnlRecover"
        Me.pnlRecover.Size = New System.Drawing.Size(317, 23)
        Me.pnlRecover.TabIndex = 1
        '
        'lnkRecover
        '
        Me.lnkRecover.AutoSize = True
        Me.lnkRecover.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkRecover.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkRecover.Image = My.Resources.Resources.Restore
        Me.lnkRecover.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkRecover.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkRecover.Location = New System.Drawing.Point(2, 2)
        Me.lnkRecover.Name = "lnkRecover"
        Me.lnkRecover.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lnkRecover.Size = New System.Drawing.Size(106, 19)
        Me.lnkRecover.TabIndex = 0
        Me.lnkRecover.TabStop = True
        Me.lnkRecover.Text = "lnkRecover"
        '
        'ucHome
        '
        Me.AllowDrop = True
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpOnline)
        Me.Controls.Add(Me.pnlGettingStarted)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucHome"
        Me.Size = New System.Drawing.Size(627, 508)
        CType(Me.grpOnline, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOnline.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.pnlGettingStarted, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlGettingStarted.ResumeLayout(False)
        Me.pnlGettingStarted.PerformLayout()
        CType(Me.grpRecentProjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRecentProjects.ResumeLayout(False)
        CType(Me.pnlRecover, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRecover.ResumeLayout(False)
        Me.pnlRecover.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpOnline As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents pnlGettingStarted As DevExpress.XtraEditors.PanelControl
    Private WithEvents lblNews As DevExpress.XtraEditors.LabelControl
    Private WithEvents pnlNews As System.Windows.Forms.Panel
    Private WithEvents pnlWorkshops As System.Windows.Forms.Panel
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblWorkshops As DevExpress.XtraEditors.LabelControl
    Private WithEvents grpRecentProjects As DevExpress.XtraEditors.GroupControl
    Private WithEvents pnlRecentProjects As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents pnlRecover As DevExpress.XtraEditors.PanelControl
    Private WithEvents lnkRecover As System.Windows.Forms.LinkLabel

End Class
End Namespace
