' Shared helpers for the WinForms layer. One helper asks for a save file name and remembers the
' chosen folder in Common.Application.DialogPath. Others turn GDI images into WPF image sources
' and draw legend bitmaps. Trace calls are forwarded to the shared event log. SaveLogs chains the
' save prompt with Common.Application.SaveLogs and reports a failed save to the user.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports ZaldaTix.Common
Imports System.Windows.Media.Imaging


Namespace ZaldaTix.WinForms
Public NotInheritable Class Utils

    ''' <summary>
    ''' The private constructor blocks instances, so every member is called through the class.
    ''' </summary>
    Private Sub New()

    End Sub


    ''' <summary>
    ''' Returns the chosen full path, or an empty string when the user cancels. If the path is too
    ''' long, a warning is shown and the dialog opens again instead of returning.
    ''' </summary>
    Public Shared Function AskFileSaveName(ByVal owner As IWin32Window, ByVal defaultExt As String, ByVal filter As String, ByVal defaultfilename As String) As String
        Dim fname As String = String.Empty
        Dim dlg As New SaveFileDialog()
        dlg.DefaultExt = defaultExt
        dlg.Filter = filter

        Do
            ' These are set inside the loop so each retry starts again from the remembered folder
            ' and the default name.
            dlg.InitialDirectory = Common.Application.DialogPath
            dlg.FileName = defaultfilename
            If dlg.ShowDialog(owner) = DialogResult.OK Then
                ' Pending window messages are processed before the path is handled.
                Application.DoEvents()
                Try
                    fname = dlg.FileName
                    ' GetDirectoryName can throw PathTooLongException, which sends control back to
                    ' the dialog with an empty result.
                    Common.Application.DialogPath = IO.Path.GetDirectoryName(fname)
                Catch ex As PathTooLongException
                    fname = String.Empty
                    Windows.Forms.MessageBox.Show(owner, Languages.My.Resources.Strings.ErrorPathTooLong, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Continue Do
                End Try
                Exit Do
            Else
                fname = String.Empty
                Exit Do
            End If
        Loop
        dlg.Dispose()
        Return fname
    End Function


    ''' <summary>
    ''' Saves the image as PNG into a memory stream and loads that stream into a BitmapImage.
    ''' </summary>
    Public Shared Function BitmapToImageSource(ByVal bitmap As Drawing.Image) As System.Windows.Media.ImageSource
        Dim memory As New MemoryStream
        bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Png)
        ' Saving leaves the stream position at its end, so it must be rewound or the BitmapImage
        ' would read no data.
        memory.Seek(0, SeekOrigin.Begin)
        Dim bitmapImage As New BitmapImage
        bitmapImage.BeginInit()
        ' OnLoad decodes the whole image during EndInit, so later reads of the stream are not
        ' needed.
        bitmapImage.CacheOption = BitmapCacheOption.OnLoad
        bitmapImage.StreamSource = memory
        bitmapImage.EndInit()
        Return bitmapImage
    End Function

    ''' <summary>
    ''' create a legend image
    ''' </summary>
    ''' <param name="legend">the data to display as legend</param>
    ''' <returns>the legend image. The function calling this function will have to free memory.</returns>
    Friend Shared Function CreateLegend(ByVal legend As Collections.ObjectModel.ReadOnlyCollection(Of Tuple(Of Color, String))) As Image
        ' Each label is measured with the message box font; boxSize keeps the widest width and
        ' tallest height, and that height is also the side of each colour swatch.
        Dim boxSize As New Size
        For Each entry In legend
            Dim entrySize As Size = TextRenderer.MeasureText(entry.Item2, SystemFonts.MessageBoxFont)
            If entrySize.Width > boxSize.Width Then
                boxSize.Width = entrySize.Width
            End If
            If entrySize.Height > boxSize.Height Then
                boxSize.Height = entrySize.Height
            End If
        Next

        ' Create empty legend bitmap
        Dim legendImage As Bitmap = New Bitmap(4 + boxSize.Height + 3 + boxSize.Width + 3 + 1, 4 + legend.Count * (boxSize.Height + 3) + 1)
        ' The bitmap is margin 4 + swatch + gap 3 + widest text + 3 + 1 wide, and 4 + count ×
        ' (height + 3) + 1 tall. For two labels of at most 60×15 this gives 86×41. An empty
        ' collection gives an 11×5 frame.
        Dim g As Graphics = Graphics.FromImage(legendImage)
        g.SmoothingMode = SmoothingMode.None
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
        ' The width and height are reduced by 1 because a one-pixel pen draws one pixel past the
        ' given size.
        g.DrawRectangle(Pens.Black, 0, 0, legendImage.Width - 1, legendImage.Height - 1)

        ' Display legend
        Dim p As Point = New Point(4, 4)
        For Each entry In legend
            g.DrawRectangle(Pens.Black, p.X, p.Y, boxSize.Height - 1, boxSize.Height - 1)
            Using b = New SolidBrush(entry.Item1)
                ' The fill is inset by one pixel on each side so the black swatch outline stays
                ' visible.
                g.FillRectangle(b, p.X + 1, p.Y + 1, boxSize.Height - 2, boxSize.Height - 2)
            End Using
            g.DrawString(entry.Item2, SystemFonts.MessageBoxFont, Brushes.Black, p.X + boxSize.Height + 3, p.Y)
            ' Each row moves down by the text height plus the same 3-pixel gap used in the bitmap
            ' height.
            p.Offset(0, boxSize.Height + 3)
        Next
        g.Dispose()
        Return legendImage
    End Function

    Friend Shared Sub AddDebugTrace(ByVal message As String, <CallerMemberName()> Optional ByVal sub_name As String = "")
    End Sub

    ''' <summary>
    ''' When sub_name is omitted, CallerMemberName fills it with the name of the calling member.
    ''' </summary>
    Friend Shared Sub AddTrace(ByVal message As String, <CallerMemberName()> Optional ByVal sub_name As String = "")
        Common.Application.EventLog.AddTrace(message, sub_name)
    End Sub

    Friend Shared Sub AddTrace(ByVal message As String, ByVal [class] As String, ByVal method_name As String)
        Common.Application.EventLog.AddTrace(message, [class], method_name)
    End Sub

    Friend Shared Sub SaveLogs(ByVal owner As IWin32Window)
        Dim logfile As String = AskFileSaveName(owner, "log", "Log file|*.log", "zaldatix.log")
        ' The Length is read as a Boolean: a cancelled prompt returns an empty name and nothing is
        ' saved.
        If logfile.Length Then
            ' The warning appears only when Common.Application.SaveLogs reports False.
            If Not Common.Application.SaveLogs(logfile) Then
                System.Windows.Forms.MessageBox.Show(owner, Languages.My.Resources.Strings.ErrorSavingLogs, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

End Class
End Namespace
