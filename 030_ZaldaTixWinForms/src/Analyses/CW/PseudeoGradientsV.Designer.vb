Namespace Analyses.CW
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PseudeoGradientsV
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ddFile = New System.Windows.Forms.ComboBox()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.ResultsSwitcher = New ZaldaTix.WinForms.ucResultsSwitcher()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ProfileChart = New ZaldaTix.WinForms.ucChart()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ddFile
        '
        Me.ddFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddFile.FormattingEnabled = True
        Me.ddFile.Location = New System.Drawing.Point(90, 3)
        Me.ddFile.Name = "ddFile"
        Me.ddFile.Size = New System.Drawing.Size(180, 21)
        Me.ddFile.TabIndex = 1
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(3, 6)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(33, 13)
        Me.lblFile.TabIndex = 0
        Me.lblFile.Text = "lblFile"
        '
        'ResultsSwitcher
        '
        Me.ResultsSwitcher.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultsSwitcher.Location = New System.Drawing.Point(3, 263)
        Me.ResultsSwitcher.Name = "ResultsSwitcher"
        Me.ResultsSwitcher.Size = New System.Drawing.Size(555, 254)
        Me.ResultsSwitcher.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ResultsSwitcher, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ProfileChart, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 30)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(561, 520)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'ProfileChart
        '
        Me.ProfileChart.AutoFormatAxisY = True
        Me.ProfileChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProfileChart.InteractionEnabled = False
        Me.ProfileChart.Location = New System.Drawing.Point(3, 3)
        Me.ProfileChart.Name = "ProfileChart"
        Me.ProfileChart.ShowLogScale = False
        Me.ProfileChart.ShowNavControls = True
        Me.ProfileChart.ShowSync = False
        Me.ProfileChart.Size = New System.Drawing.Size(555, 254)
        Me.ProfileChart.SyncEnabled = False
        Me.ProfileChart.TabIndex = 0
        '
        'PseudeoGradientsV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ddFile)
        Me.Controls.Add(Me.lblFile)
        Me.Name = "PseudeoGradientsV"
        Me.Size = New System.Drawing.Size(561, 550)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents ddFile As ComboBox
    Private WithEvents lblFile As Label
    Private WithEvents ResultsSwitcher As ucResultsSwitcher
    Private WithEvents ProfileChart As ucChart
    Private WithEvents TableLayoutPanel1 As TableLayoutPanel
End Class
End Namespace
