' Extends the grid with a right-click menu that copies the bound DataTable to the clipboard as
' tab-separated text or raises PasteRequested, and with read-only cell colouring. The AllowCopy
' and AllowPaste flags decide which menu items appear. The view field is rebound on each
' DataSourceChanged and is shared by the event handlers, the copy code and the formatting helpers.
' So a data source must be assigned before CopyToClipboard, FitToContents or UpdateColumnFormats
' is called. Copying follows the grid's sort order and its visible columns, writing through
' SaveDataTableToStream.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports System.ComponentModel

Public NotInheritable Class DXGridEx
    Inherits DevExpress.XtraGrid.GridControl

    Private mbAllowCopy As Boolean
    Private mbAllowPaste As Boolean
    ''' <summary>
    ''' Built once in the constructor; PopupMenuShowing shows it in place of the view's own menu.
    ''' </summary>
    Private mnuContext As ContextMenuStrip

    ''' <summary>
    ''' Read once from the skin at construction, so a later skin change does not update it.
    ''' </summary>
    Private moReadOnlyColor As Color

    Private WithEvents mnuContextCopyWithHeaders As ToolStripMenuItem
    Private WithEvents mnuContextCopyWithoutHeaders As ToolStripMenuItem
    Private WithEvents mnuContextPaste As ToolStripMenuItem

    Private WithEvents moView As GridView
    Public Event PasteRequested()

    Public Sub New()
        MyBase.New()

        mnuContext = New ContextMenuStrip
        mnuContext.RenderMode = ToolStripRenderMode.System
        mnuContext.ShowImageMargin = False

        mnuContextCopyWithHeaders = New ToolStripMenuItem("Copy table to Clipboard")
        mnuContext.Items.Add(mnuContextCopyWithHeaders)

        mnuContextCopyWithoutHeaders = New ToolStripMenuItem("Copy table without column names")
        mnuContext.Items.Add(mnuContextCopyWithoutHeaders)

        mnuContextPaste = New ToolStripMenuItem("Paste Clipboard to table")
        mnuContext.Items.Add(mnuContextPaste)

        Dim oSkin As Skin

        ' The Control colour of the default look-and-feel skin becomes the background for
        ' read-only cells and for the empty area of the view.
        oSkin = CommonSkins.GetSkin(UserLookAndFeel.Default)
        moReadOnlyColor = oSkin.Colors(CommonColors.Control)
    End Sub

    Public Property AllowCopy() As Boolean
        Get
            Return mbAllowCopy
        End Get
        Set(ByVal value As Boolean)
            mbAllowCopy = value
        End Set
    End Property

    Public Property AllowPaste() As Boolean
        Get
            Return mbAllowPaste
        End Get
        Set(ByVal value As Boolean)
            mbAllowPaste = value
        End Set
    End Property

    Public ReadOnly Property ReadOnlyColor() As Color
        Get
            Return moReadOnlyColor
        End Get
    End Property

    Private Sub mnuContextCopyWithHeaders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextCopyWithHeaders.Click
        CopyToClipboard(True)
    End Sub

    Private Sub mnuContextCopyWithoutHeaders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextCopyWithoutHeaders.Click
        CopyToClipboard(False)
    End Sub

    Private Sub mnuContextPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextPaste.Click
        ' The menu item is hidden when paste is off, so this check only matters if the handler is
        ' invoked some other way; the host does the actual pasting on PasteRequested.
        If AllowPaste Then
            RaiseEvent PasteRequested()
        End If
    End Sub

    Private Sub moView_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles moView.PopupMenuShowing
        ' With both flags off, nothing is shown here. When it is shown, the menu is positioned at
        ' e.Point relative to this control.
        If mbAllowCopy Or mbAllowPaste Then
            mnuContextCopyWithHeaders.Visible = mbAllowCopy
            mnuContextCopyWithoutHeaders.Visible = mbAllowCopy
            mnuContextPaste.Visible = mbAllowPaste
            mnuContext.Show(Me, e.Point)
        End If
    End Sub

    Private Sub moView_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles moView.RowCellStyle
        ' A cell is greyed if the whole view cannot be edited, the view is read-only, or the
        ' cell's own column is read-only.
        If (Not moView.Editable) OrElse moView.OptionsBehavior.ReadOnly OrElse e.Column.ReadOnly Then
            e.Appearance.BackColor = ReadOnlyColor
        End If
    End Sub

    Private Sub DXGridEx_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        ' moView is declared WithEvents, so reassigning it moves the PopupMenuShowing and
        ' RowCellStyle handlers to the new view. The DirectCast assumes the first view is a
        ' GridView.
        If MyBase.Views.Count = 0 Then
            moView = Nothing
        Else
            moView = DirectCast(MyBase.Views(0), DevExpress.XtraGrid.Views.Grid.GridView)
            moView.Appearance.Empty.BackColor = moReadOnlyColor
        End If
    End Sub

    ''' <summary>
    ''' Write grid to clipboard
    ''' </summary>
    ''' <param name="abWriteCaptions">Clipboard should contain table header</param>
    ''' <remarks></remarks>
    Public Sub CopyToClipboard(ByVal abWriteCaptions As Boolean)
        Dim strStreamData As String
        Dim loTable As DataTable

        ' Any exception is caught and dropped, so the call returns quietly without touching the
        ' clipboard. Examples are a data source that is not a DataTable, a missing view, or a
        ' clipboard held by another process.
        Try
            loTable = CType(MyBase.DataSource, DataTable)

            Using oStreamWriter As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                ' With no grid sort, the table's DefaultView is used as it stands, including any
                ' Sort or RowFilter set on it.
                If CType(moView, DevExpress.XtraGrid.Views.Grid.GridView).SortInfo.Count = 0 Then
                    SaveDataTableToStream(loTable.DefaultView, oStreamWriter, abWriteCaptions)
                Else
                    Using loView As New DataView(loTable)
                        Dim loSortList As List(Of String)
                        loSortList = New List(Of String)(loTable.Columns.Count)

                        ' Grid sort columns become a DataView sort expression in grid order; for
                        ' example, Name ascending then Date descending gives "Name ASC,Date DESC".
                        ' Columns whose SortOrder is None are skipped.
                        For Each loSortInfo As DevExpress.XtraGrid.Columns.GridColumnSortInfo In CType(moView, DevExpress.XtraGrid.Views.Grid.GridView).SortInfo
                            If loSortInfo.SortOrder = ColumnSortOrder.Ascending Then
                                loSortList.Add(loSortInfo.Column.FieldName + " ASC")
                            ElseIf loSortInfo.SortOrder = ColumnSortOrder.Descending Then
                                loSortList.Add(loSortInfo.Column.FieldName + " DESC")
                            End If
                        Next loSortInfo

                        loView.Sort = String.Join(",", loSortList)
                        SaveDataTableToStream(loView, oStreamWriter, abWriteCaptions)
                    End Using
                End If
                strStreamData = oStreamWriter.ToString
            End Using 'oStreamWriter

            ' Empty output, such as a grid with no visible columns, clears the clipboard instead
            ' of leaving stale content.
            If String.IsNullOrEmpty(strStreamData) Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(strStreamData, TextDataFormat.UnicodeText)
            End If
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' This method ensures that the grid view only shows the table
    ''' </summary>
    Public Sub FitToContents()
        ' The 32767 by 32767 bounds let the view work out its full height without being clipped by
        ' the control's current size.
        Dim oViewInfo As GridViewInfo = CType(moView.GetViewInfo, GridViewInfo)
        moView.GridControl.Height = oViewInfo.CalcRealViewHeight(New Rectangle(0, 0, 32767, 32767))

        Dim loCaptionSize As Size
        If moView.OptionsView.ShowViewCaption Then loCaptionSize = TextRenderer.MeasureText(moView.ViewCaption, moView.Appearance.ViewCaption.Font)

        Dim liWidth As Integer
        ' Width is the columns plus the row indicator plus 4 pixels, but at least the caption
        ' text. For example, 300 + 20 + 4 = 324, while a caption measuring 400 widens it to 400.
        ' The caption is measured only when shown; otherwise its size stays zero.
        liWidth = Math.Max(oViewInfo.ViewRects.ColumnTotalWidth + oViewInfo.ViewRects.IndicatorWidth + 4, loCaptionSize.Width)
        moView.GridControl.Width = liWidth

    End Sub

    ''' <summary>
    ''' Saves the contents of the data table to the Stream object. 
    ''' </summary>
    ''' <param name="aoView">DataView to process.</param>
    ''' <param name="aoTextWriter">TextStream object to which the table data is saved.</param>
    ''' <param name="abWriteCaptions">Defines whether column captions have to be exported (True) or not (False).</param>
    ''' <remarks>Only visible columns are exported to the Stream.</remarks>
    Private Sub SaveDataTableToStream(ByVal aoView As DataView, ByVal aoTextWriter As System.IO.TextWriter, ByVal abWriteCaptions As Boolean)
        ' The output is tab-separated within a line and CRLF-separated between lines, with no
        ' trailing newline. For example, visible columns A and B with rows (1, null) and (2, x)
        ' give "A<tab>B", CRLF, "1<tab>", CRLF, "2<tab>x".
        Dim lbIsFirstColumn As Boolean = True
        Dim lbIsFirstRecord As Boolean = True
        Const lcTab As Char = ControlChars.Tab
        Const lcCr As String = vbCrLf

        With aoTextWriter

            'Output column captions:
            If abWriteCaptions Then
                For i As Integer = 0 To aoView.Table.Columns.Count - 1
                    ' Grid column i decides whether table column i is exported, so the grid's
                    ' columns must match the table's columns in count and order.
                    If CType(moView, GridView).Columns(i).Visible Then
                        If lbIsFirstColumn Then
                            lbIsFirstColumn = False
                        Else
                            .Write(lcTab)
                        End If

                        ' A line break inside a caption would split the header row, so it becomes
                        ' a space.
                        .Write(aoView.Table.Columns(i).Caption.Replace(vbCrLf, " "))
                    End If
                Next
                ' Marking the first record as written makes the first data row start with a CRLF
                ' after the header line.
                lbIsFirstRecord = False
            End If  'If abWriteCaptions Then

            'Output each row:
            For Each objRow As DataRowView In aoView
                lbIsFirstColumn = True

                For i As Integer = 0 To aoView.Table.Columns.Count - 1
                    If CType(moView, GridView).Columns(i).Visible Then
                        If lbIsFirstColumn Then
                            lbIsFirstColumn = False

                            ' The line break is written before a row's first visible cell, not
                            ' after the row. So a row with no visible columns writes nothing and
                            ' leaves no blank line.
                            If lbIsFirstRecord Then
                                lbIsFirstRecord = False
                            Else
                                .Write(lcCr)
                            End If
                        Else
                            .Write(lcTab)
                        End If

                        If objRow.Row.IsNull(i) Then
                            .Write("")
                        Else
                            .Write(objRow(i).ToString())
                        End If

                    End If
                Next i
            Next
        End With
    End Sub

    Public Sub UpdateColumnFormats()
        Dim loTable As DataTable

        ' Nothing happens unless the data source is a DataTable. Grid columns are then matched to
        ' table columns by position.
        loTable = TryCast(MyBase.DataSource, DataTable)
        If loTable IsNot Nothing Then
            For liIndex As Integer = 0 To loTable.Columns.Count - 1
                'This ensures that the grid column header match the table column header.
                moView.Columns(liIndex).Caption = loTable.Columns(liIndex).Caption
                ' Only the first extended property is read, and it must be a NumberFormatInfo or
                ' the cast throws. It then acts as the format provider for the "n" number format.
                If loTable.Columns(liIndex).ExtendedProperties.Count <> 0 Then
                    moView.Columns(liIndex).DisplayFormat.Format = CType(loTable.Columns(liIndex).ExtendedProperties.Item(0), System.Globalization.NumberFormatInfo)
                    moView.Columns(liIndex).DisplayFormat.FormatString = "n"
                    moView.Columns(liIndex).DisplayFormat.FormatType = FormatType.Custom
                End If
            Next liIndex
        End If
    End Sub

End Class
