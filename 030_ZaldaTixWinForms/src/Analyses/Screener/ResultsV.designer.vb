Namespace Analyses.Screener
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ResultsV
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing Then
                If ResultsSwitcher IsNot Nothing Then
                    ResultsSwitcher.Dispose()
                End If
                SummaryTextBox.Dispose()
                If (components IsNot Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Component Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents pnlResult As System.Windows.Forms.Panel
    Private WithEvents tvResults As System.Windows.Forms.TreeView

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlResult = New System.Windows.Forms.Panel()
        Me.tvResults = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'pnlResult
        '
        Me.pnlResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlResult.Location = New System.Drawing.Point(231, 0)
        Me.pnlResult.Name = "pnlResult"
        Me.pnlResult.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.pnlResult.Size = New System.Drawing.Size(169, 400)
        Me.pnlResult.TabIndex = 1
        '
        'tvResults
        '
        Me.tvResults.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvResults.HideSelection = False
        Me.tvResults.Indent = 15
        Me.tvResults.Location = New System.Drawing.Point(0, 0)
        Me.tvResults.Name = "tvResults"
        Me.tvResults.Size = New System.Drawing.Size(231, 400)
        Me.tvResults.TabIndex = 2
        '
        'ResultsV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlResult)
        Me.Controls.Add(Me.tvResults)
        Me.Name = "ResultsV"
        Me.Size = New System.Drawing.Size(400, 400)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
