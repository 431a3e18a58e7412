Namespace Analyses.CW
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CurlWarpMainV
    Inherits ZaldaTix.WinForms.IAnalysisControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
                RideQualityView?.Dispose()
                GradientsView?.Dispose()
                InputsView?.Dispose()
                BarManager?.Dispose()
                NavigationMenu?.Dispose()
                NavItemInputs?.Dispose()
                NavigationMenu?.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        AutoScaleMode = AutoScaleMode.Font
    End Sub

End Class
End Namespace
