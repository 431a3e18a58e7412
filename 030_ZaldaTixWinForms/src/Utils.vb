' Shared helpers for the Windows Forms screens. One shows a save dialog that starts in, and
' remembers, the folder kept in Workspace.DialogPath. One turns a GDI+ image into a WPF
' ImageSource by way of PNG bytes. One refreshes bindings whenever a view model reports a change.
' One draws a colour-keyed legend bitmap. One copies an edited grinding-locations row back into
' its location. The private constructor keeps the class from being created, so every member is
' called through the type.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO
Imports System.Windows.Media.Imaging

''' <summary>
''' Static utility class for common windows functions.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Utils

#Region " Constructor "

    Private Sub New()
    End Sub

#End Region

#Region " Constants "

    Friend Const ciControlSpacing As Integer = 2

#End Region

#Region " Public Methods "

    Public Shared Function AskFileSaveName(aoParentForm As System.Windows.Forms.IWin32Window,
                                           asExtension As String,
                                           asFilter As String,
                                           asFileName As String) As String

        Dim sFileName = ""
        ' The dialog is reused across retries, so the extension and filter are set only once.
        Using dialog = New SaveFileDialog
            dialog.DefaultExt = asExtension
            dialog.Filter = asFilter

            ' The loop repeats only when the chosen path is too long for Path.GetDirectoryName; a
            ' cancel or a successful pick leaves it. Each pass puts back the stored folder and the
            ' caller's suggested name.
            While (True)
                dialog.InitialDirectory = Common.Workspace.DialogPath
                dialog.FileName = asFileName
                ' Any result other than OK, such as Cancel or closing the dialog, returns an empty
                ' string. Callers treat "" as no file chosen.
                If (dialog.ShowDialog(aoParentForm) <> Windows.Forms.DialogResult.OK) Then
                    sFileName = ""
                    Exit While
                Else
                    Try
                        sFileName = dialog.FileName
                        ' The chosen folder is saved so the next save or open dialog starts there.
                        Common.Workspace.DialogPath = Path.GetDirectoryName(sFileName)
                        Exit While
                    Catch ex As PathTooLongException
                        sFileName = ""

                        ' After this warning the loop shows the dialog again instead of returning.
                        MessageBox.Show(aoParentForm, Languages.Strings.ErrorPathTooLong, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, Nothing)
                    End Try
                End If
            End While
        End Using

        Return sFileName
    End Function

    Public Shared Function BitmapToImageSource(aoBitmap As Image) As System.Windows.Media.ImageSource

        Dim stream = New MemoryStream()
        aoBitmap.Save(stream, Imaging.ImageFormat.Png)
        ' Save leaves the stream positioned at its end, so it is rewound for BitmapImage to read
        ' from the first byte.
        stream.Seek(0, SeekOrigin.Begin)

        Dim image = New BitmapImage()
        image.BeginInit()
        ' OnLoad makes EndInit decode the whole stream at once, so the returned image does not
        ' read from the stream later.
        image.CacheOption = BitmapCacheOption.OnLoad
        image.StreamSource = stream
        image.EndInit()

        Return image
    End Function

    ''' <summary>
    ''' Makes the controls bound through aoSource follow aoModel. Under Mono a CurrencyManager hands
    ''' an item's change on to its bindings only while the item is being edited, so a view model's
    ''' PropertyChanged never reaches them; resetting the bindings pushes every value again.
    ''' </summary>
    Friend Shared Sub FollowPropertyChanged(aoSource As BindingSource, aoModel As ComponentModel.INotifyPropertyChanged)
        ' ResetBindings(False) tells the bindings that only values changed and the schema did not,
        ' so each bound control reads its property again. The lambda holds aoSource, which stays
        ' reachable for as long as aoModel lives.
        AddHandler aoModel.PropertyChanged, Sub(sender, e) aoSource.ResetBindings(False)
    End Sub

    Friend Shared Function CreateLegend(aoItems As System.Collections.ObjectModel.ReadOnlyCollection(Of Tuple(Of Color, String))) As Image

        ' The text size is the largest width and the largest height over all labels. The colour
        ' swatch is a square whose side equals that height.
        Dim oBoxSize As New Size

        For Each oItem In aoItems
            Dim oTextSize = TextRenderer.MeasureText(oItem.Item2, SystemFonts.MessageBoxFont)
            If oTextSize.Width > oBoxSize.Width Then oBoxSize.Width = oTextSize.Width
            If oTextSize.Height > oBoxSize.Height Then oBoxSize.Height = oTextSize.Height
        Next

        ' For example, with the largest label at 80x15 and two items, the bitmap is 4+15+3+80+3+1
        ' = 106 wide and 4+2*(15+3)+1 = 41 high. With no items it is 11x5 and holds only the
        ' border.
        Dim oLegend As New Bitmap(4 + oBoxSize.Height + 3 + oBoxSize.Width + 3 + 1, 4 + aoItems.Count * (oBoxSize.Height + 3) + 1)

        Dim oGraphics = Graphics.FromImage(oLegend)
        oGraphics.SmoothingMode = SmoothingMode.None
        oGraphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit

        ' A one-pixel pen draws one pixel beyond the given size, so the rectangle uses Width-1 and
        ' Height-1 to stay inside the bitmap.
        oGraphics.DrawRectangle(Pens.Black, 0, 0, oLegend.Width - 1, oLegend.Height - 1)

        Dim oPoint As New Point(4, 4)
        For Each oItem In aoItems
            oGraphics.DrawRectangle(Pens.Black, oPoint.X, oPoint.Y, oBoxSize.Height - 1, oBoxSize.Height - 1)

            Using oBrush As New SolidBrush(oItem.Item1)
                ' The fill is inset one pixel on every side so the black swatch outline stays
                ' visible.
                oGraphics.FillRectangle(oBrush, oPoint.X + 1, oPoint.Y + 1, oBoxSize.Height - 2, oBoxSize.Height - 2)
            End Using

            oGraphics.DrawString(oItem.Item2, SystemFonts.MessageBoxFont, Brushes.Black, oPoint.X + oBoxSize.Height + 3, oPoint.Y)

            ' Each row advances by the text height plus the same 3-pixel gap that is used between
            ' the swatch and the label.
            oPoint.Offset(0, oBoxSize.Height + 3)
        Next

        oGraphics.Dispose()
        Return oLegend

    End Function


#End Region

#Region " Grinding "

    ''' <summary>
    ''' Reads an edited grinding locations row, in the column layout the grinding views fill it
    ''' with, back into its location. Start and stop snap to the nearest sample of the file's
    ''' distance, or of its mileposts when the project shows mileposts.
    ''' </summary>
    Friend Shared Sub ReadGrindingLocationRow(aoRow As DataRow, aoLocation As ZaldaTix.Common.Analyses.Grinding.GrindingLocation, aoFile As LORDATIX.Profiles.DataFile)
        Dim loPositions = aoFile.Distance
        If ZaldaTix.Common.Workspace.Project.UsingMileposts.GetValue Then loPositions = aoFile.Mileposts
        ' The columns are read by position: 0 enabled, 1 start position, 2 stop position, 3
        ' direction, 4 head height. Changing the order in which the views build the row breaks
        ' this mapping.
        aoLocation.Enabled.SetValue(CBool(aoRow.Item(0)))
        aoLocation.StartIndex.SetValue(loPositions.FindNearestIndex(CDbl(aoRow.Item(1))))
        aoLocation.StopIndex.SetValue(loPositions.FindNearestIndex(CDbl(aoRow.Item(2))))
        ' The direction cell holds the list item shown in the combo box, not the enum itself, so
        ' its Value is unwrapped.
        aoLocation.Direction.SetValue(CType(aoRow.Item(3), LORDATIX.UI.Win.ListItem(Of ZaldaTix.Common.Analyses.Grinding.eGrindingDirection)).Value)
        aoLocation.HeadHeight.SetValue(CSng(aoRow.Item(4)))
    End Sub

#End Region

End Class
