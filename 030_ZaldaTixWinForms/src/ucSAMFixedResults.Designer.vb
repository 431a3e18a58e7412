<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial NotInheritable Class ucSAMFixedResults
    Inherits IContentControl

    'Event handlers and other code found in ucSAMFixedResults.vb

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tblLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.chartComparison = New ZaldaTix.WinForms.ucChart()
        Me.ucResults = New ZaldaTix.WinForms.ucResultsSwitcher()
        Me.tblLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblLayout
        '
        Me.tblLayout.ColumnCount = 1
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblLayout.Controls.Add(Me.chartComparison, 0, 1)
        Me.tblLayout.Controls.Add(Me.ucResults, 0, 0)
        Me.tblLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLayout.Location = New System.Drawing.Point(0, 0)
        Me.tblLayout.Name = "tblLayout"
        Me.tblLayout.RowCount = 2
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblLayout.Size = New System.Drawing.Size(588, 589)
        Me.tblLayout.TabIndex = 2
        '
        'chartComparison
        '
        Me.chartComparison.AutoFormatAxisY = True
        Me.chartComparison.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartComparison.InteractionEnabled = False
        Me.chartComparison.Location = New System.Drawing.Point(0, 296)
        Me.chartComparison.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.chartComparison.Name = "chartComparison"
        Me.chartComparison.ShowLogScale = False
        Me.chartComparison.ShowNavControls = False
        Me.chartComparison.ShowSync = False
        Me.chartComparison.Size = New System.Drawing.Size(588, 293)
        Me.chartComparison.SyncEnabled = False
        Me.chartComparison.TabIndex = 1
        '
        'ucResults
        '
        Me.ucResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucResults.Location = New System.Drawing.Point(0, 0)
        Me.ucResults.Margin = New System.Windows.Forms.Padding(0)
        Me.ucResults.Name = "ucResults"
        Me.ucResults.Size = New System.Drawing.Size(588, 294)
        Me.ucResults.TabIndex = 0
        '
        'ucSAMFixedResults2
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblLayout)
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ucSAMFixedResults2"
        Me.Size = New System.Drawing.Size(588, 589)
        Me.tblLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents chartComparison As ucChart
    Private WithEvents tblLayout As Windows.Forms.TableLayoutPanel
    Private WithEvents ucResults As ucResultsSwitcher
End Class
