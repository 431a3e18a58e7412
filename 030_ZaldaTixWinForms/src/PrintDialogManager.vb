' Serves the chart library's print-dialog interface for one PrintDocument and owner window; page
' setup opens a standard WinForms dialog bound to that document.
Imports ZaldaTix.Wpf.Charts
Imports System.Drawing.Printing

Public Class PrintDialogManager
    Implements IPrintDialogManager

    Private ReadOnly _Document As PrintDocument
    Private ReadOnly _Owner As IWin32Window

    Public Sub New(document As PrintDocument, owner As IWin32Window)
        _Document = document
        _Owner = owner
    End Sub

    ''' <inheritdoc />
    Public Sub ShowPageSetupDialog() Implements IPrintDialogManager.ShowPageSetupDialog
        ' The Using block disposes the dialog after it closes; its result is not checked.
        Using dialog As New PageSetupDialog()
            dialog.Document = _Document
            dialog.ShowDialog(_Owner)
        End Using
    End Sub

    Public Sub ShowPrintDialog() Implements IPrintDialogManager.ShowPrintDialog
    End Sub
End Class
