Namespace Analyses.Screener
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainV
    Inherits ZaldaTix.WinForms.IAnalysisControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
                ResultsView?.Dispose()
                InputsView?.Dispose()
                NavigationMenu?.Dispose()
                BarManager?.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        AutoScaleMode = AutoScaleMode.Font
    End Sub

End Class
End Namespace
