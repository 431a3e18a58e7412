' Extends C1FlexGrid with a right-click menu that copies the bound table as tab-separated text or
' requests a paste. It also adds helpers for inch-based sizing, fitting the control to its
' content, nested redraw suspension, and column formats taken from DataTable metadata. The
' constructor builds the menu and sets owner drawing, cell selection, and no sorting or dragging.
' The AllowCopy and AllowPaste flags decide which menu items show. Copying walks the DataTable's
' DefaultView through SaveDataTableToStream, which pairs data column i with grid column i +
' Cols.Fixed. Pasting is not done here: the grid raises PasteRequested for its owner to handle.
Imports System.IO
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports System.Data
Imports LORDATIX.Common

<LicenseProvider(GetType(LicenseProvider))> _
Public NotInheritable Class GridEx
    Inherits C1FlexGrid

    ''' <summary>
    ''' Holds saved Redraw values, one per SuspendRedraw call; ResumeRedraw pops them in reverse
    ''' order, so nested suspensions unwind correctly.
    ''' </summary>
    Private moRedraw As Stack(Of Boolean) = New Stack(Of Boolean)()
    ''' <summary>
    ''' Both flags start False, so by default the context menu is cancelled when it opens.
    ''' </summary>
    Private mbAllowCopy As Boolean
    Private mbAllowPaste As Boolean
    Private WithEvents mnuContext As ContextMenuStrip
    Private WithEvents mnuContextCopyWithHeaders As ToolStripMenuItem
    Private WithEvents mnuContextCopyWithoutHeaders As ToolStripMenuItem
    Private WithEvents mnuContextPaste As ToolStripMenuItem
    ''' <summary>
    ''' The range CopyGrid places on the clipboard; it stays Nothing until one of the SetCopyRange
    ''' overloads runs.
    ''' </summary>
    Private moCopyRange As CellRange

#Region " Event Handlers "

    ''' <summary>
    ''' Ctrl+C and Ctrl+Insert are taken over only when the selection is one cell, and e.Handled
    ''' stops further key processing; multi-cell selections keep the grid's default handling.
    ''' </summary>
    Private Sub GridEx_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Me.Selection.IsSingleCell Then
            If (e.Control AndAlso e.KeyCode = Keys.C) OrElse _
               (e.Control AndAlso e.KeyCode = Keys.Insert) Then _
                Copy() : e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' DrawMode is set to OwnerDraw in the constructor, so this fires for every cell, but only the
    ''' top-left corner cell gets an explicit DrawCell call.
    ''' </summary>
    Private Sub GridEx_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles Me.OwnerDrawCell
        If e.Row = 0 AndAlso e.Col = 0 Then
            e.DrawCell()
        End If
    End Sub

    ''' <summary>
    ''' Each item's visibility follows its flag; with neither flag set, cancelling keeps an empty
    ''' menu from appearing.
    ''' </summary>
    Private Sub mnuContext_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles mnuContext.Opening
        If (mbAllowCopy Or mbAllowPaste) Then
            mnuContextCopyWithHeaders.Visible = mbAllowCopy
            mnuContextCopyWithoutHeaders.Visible = mbAllowCopy
            mnuContextPaste.Visible = mbAllowPaste
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The grid pastes nothing itself; the owner reacts to PasteRequested. AllowPaste is checked
    ''' again here, so turning it off suppresses the event even if the item is showing.
    ''' </summary>
    Private Sub mnuContextPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextPaste.Click
        If AllowPaste Then
            RaiseEvent PasteRequested()
        End If
    End Sub

    Private Sub mnuContextCopyWithHeaders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextCopyWithHeaders.Click
        CopyToClipboard(True)
    End Sub

    Private Sub mnuContextCopyWithoutHeaders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContextCopyWithoutHeaders.Click
        CopyToClipboard(False)
    End Sub

    Public Event PasteRequested()

#End Region


#Region " Properties "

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

    ''' <summary>
    ''' LastCol and LastRow are indexes that count fixed columns and rows, so each is -1 on an empty
    ''' grid.
    ''' </summary>
    Public ReadOnly Property LastCol() As Integer
        Get
            Return Cols.Count - 1
        End Get
    End Property

    Public ReadOnly Property LastRow() As Integer
        Get
            Return Rows.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' Converts pixels to inches by dividing by screen DPI: for example, 960 px wide at 96 DPI
    ''' gives 10 inches. SetWidth performs the reverse conversion.
    ''' </summary>
    Public ReadOnly Property SizeInches() As SizeF
        Get
            Using loGraphics As Graphics = CreateGraphics()
                Dim lSize As New SizeF

                lSize.Height = (Me.Height * (1 / loGraphics.DpiY))
                lSize.Width = (Me.Width * (1 / loGraphics.DpiX))

                Return lSize
            End Using
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds the context menu, whose items are wired through the WithEvents fields. It then turns
    ''' on owner drawing so GridEx_OwnerDrawCell runs, and sets cell-only selection with dragging
    ''' and sorting off.
    ''' </summary>
    Public Sub New()
        mnuContext = New ContextMenuStrip()
        mnuContext.RenderMode = ToolStripRenderMode.System
        mnuContext.ShowImageMargin = False

        mnuContextCopyWithHeaders = New ToolStripMenuItem("Copy table to Clipboard")
        mnuContext.Items.Add(mnuContextCopyWithHeaders)

        mnuContextCopyWithoutHeaders = New ToolStripMenuItem("Copy table without column names")
        mnuContext.Items.Add(mnuContextCopyWithoutHeaders)

        mnuContextPaste = New ToolStripMenuItem("Paste Clipboard to table")
        mnuContext.Items.Add(mnuContextPaste)

        Me.ContextMenuStrip = mnuContext

        Me.BorderStyle = Util.BaseControls.BorderStyleEnum.Light3D
        Me.AllowDragging = AllowDraggingEnum.None
        Me.AllowSorting = AllowSortingEnum.None
        Me.SelectionMode = SelectionModeEnum.Cell
        Me.DrawMode = DrawModeEnum.OwnerDraw

    End Sub

    ''' <summary>
    ''' The constructor does not call this, so callers must apply these font, border and header
    ''' alignment styles explicitly.
    ''' </summary>
    Public Sub InitializeStyles()
        Me.Font = SystemFonts.MessageBoxFont

        Me.Styles(CellStyleEnum.Normal).Border.Color = Color.FromArgb(208, 215, 229)
        Me.Styles(CellStyleEnum.Fixed).TextAlign = TextAlignEnum.LeftTop

    End Sub

    ''' <summary>
    ''' Changes appearance only: each column at or past Cols.Fixed gets the fixed-cell background
    ''' colour, so data cells look like header cells.
    ''' </summary>
    Public Sub MakeReadOnly()
        Dim loCol As C1.Win.C1FlexGrid.Column

        For Each loCol In Me.Cols
            If loCol.Index >= Me.Cols.Fixed Then
                Dim loStyle As CellStyle = loCol.StyleNew
                loCol.StyleDisplay.BackColor = Styles(CellStyleEnum.Fixed).BackColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sizes the client area to end one pixel past the last row's bottom and the last column's
    ''' right edge. It needs at least one row and one column, since LastRow or LastCol is -1
    ''' otherwise.
    ''' </summary>
    Public Sub AutoSizeBoth()
        Dim loSize As Size = Me.ClientSize
        loSize.Height = Me.Rows(Me.LastRow).Bottom + 1
        loSize.Width = Me.Cols(Me.LastCol).Right + 1
        ClientSize = loSize
    End Sub

    ''' <summary>
    ''' Same calculation as AutoSizeBoth, but the current width is kept.
    ''' </summary>
    Public Sub AutoSizeHeight()
        Dim loSize As Size = Me.ClientSize
        loSize.Height = Me.Rows(Me.LastRow).Bottom + 1
        ClientSize = loSize
    End Sub

    Public Sub AutoSizeWidth()
        Dim loSize As Size = Me.ClientSize
        loSize.Width = Me.Cols(Me.LastCol).Right + 1
        ClientSize = loSize
    End Sub


    'Copies the current table to the clipboard
    'With columns captions that can be displayed up to two lines
    Public Sub CopyToClipboard(ByVal abWriteCaptions As Boolean)

        Dim lo As DataView

        ' DataSource must be a DataTable or the cast throws; its DefaultView supplies the rows in
        ' the current sort and filter order.
        lo = CType(CType(Me.DataSource, DataTable).DefaultView, DataView)

        Using lsw As New System.IO.StringWriter(CultureInfo.CurrentCulture)
            SaveDataTableToStream(lo, lsw, abWriteCaptions)
            Dim ls As String = lsw.ToString()

            ' An empty result clears the clipboard instead, because Clipboard.SetText rejects an
            ' empty string.
            If String.IsNullOrEmpty(ls) Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(ls)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' SetCopyRange must run first. Carriage returns in the range's clip text become CRLF pairs,
    ''' the line break other applications expect.
    ''' </summary>
    Public Sub CopyGrid()
        System.Windows.Forms.Clipboard.SetDataObject(moCopyRange.Clip.Replace(ControlChars.Cr, ControlChars.CrLf))
    End Sub

    ''' <summary>
    ''' Restores the value saved by the matching SuspendRedraw; Stack.Pop throws
    ''' InvalidOperationException if no suspend is pending.
    ''' </summary>
    Public Sub ResumeRedraw()
        Me.Redraw = moRedraw.Pop
    End Sub

    ''' <summary>
    ''' Writes visible columns as tab-separated text, with CRLF between lines and no trailing line
    ''' break. Data column i is checked against grid column i + Cols.Fixed, so hidden grid columns
    ''' are left out of both the caption line and the data rows.
    ''' </summary>
    Friend Sub SaveDataTableToStream(ByVal aoView As DataView, ByVal aoTextWriter As TextWriter, ByVal abWriteCaptions As Boolean)
        Dim lbFirstCol As Boolean = True
        Dim lbFirstRow As Boolean = True
        Dim liRowNum As Integer

        With aoTextWriter

            'Print the captions on the first row

            If abWriteCaptions Then
                Dim liCol As Integer

                For liCol = 0 To aoView.Table.Columns.Count - 1
                    If Me.Cols(liCol + Me.Cols.Fixed).IsVisible Then

                        If lbFirstCol Then
                            lbFirstCol = False
                        Else
                            .Write(ControlChars.Tab)
                        End If
                        ' A caption split over two lines by CRLF is joined into one, with a space,
                        ' so it cannot break the line structure.
                        .Write(aoView.Table.Columns(liCol).Caption.Replace(ControlChars.CrLf, " "))

                    End If
                Next liCol

                'One row had been written
                lbFirstRow = False

            End If

            For Each lo As DataRowView In aoView
                ' Gives the 1-based position in the view, used below as the grid row index when a
                ' DataMap lookup needs the grid's cell value.
                liRowNum += 1
                lbFirstCol = True

                For liColNum As Integer = 0 To aoView.Table.Columns.Count - 1
                    Dim liFlexColNum As Integer = liColNum + Me.Cols.Fixed
                    If Me.Cols(liFlexColNum).IsVisible Then

                        ' A line break is written before each row's first visible cell, except on
                        ' the very first line. For example, captions plus two rows give header
                        ' CRLF row1 CRLF row2.
                        If lbFirstCol Then
                            lbFirstCol = False
                            If lbFirstRow Then
                                lbFirstRow = False
                            Else
                                .Write(ControlChars.CrLf)
                            End If
                        Else
                            .Write(ControlChars.Tab)
                        End If

                        ' Null cells become empty fields, so every line keeps the same number of
                        ' tabs.
                        If lo.Row.IsNull(liColNum) Then
                            .Write("")
                        Else
                            If Me.Cols(liFlexColNum).DataMap Is Nothing Then
                                .Write(lo(liColNum).ToString())
                            Else
                                ' Mapped columns write the display value the map returns for the
                                ' grid cell; when the lookup gives Nothing, the raw data value is
                                ' written instead.
                                .Write(If(Me.Cols(liFlexColNum).DataMap(Me(liRowNum, liFlexColNum)), lo(liColNum)).ToString)
                            End If
                        End If

                    End If

                Next liColNum

            Next lo

        End With

    End Sub

    ''' <summary>
    ''' Covers the whole grid, fixed rows and columns included.
    ''' </summary>
    Public Sub SetCopyRange()
        moCopyRange = GetCellRange(0, 0, LastRow, LastCol)
    End Sub

    Public Sub SetCopyRange(ByVal aiStartRow As Integer, ByVal aiStartCol As Integer, ByVal aiStopRow As Integer, ByVal aiStopCol As Integer)
        moCopyRange = GetCellRange(aiStartRow, aiStartCol, aiStopRow, aiStopCol)
    End Sub

    ''' <summary>
    ''' Multiplies inches by horizontal DPI: for example, 2.5 in at 96 DPI gives 240 px.
    ''' </summary>
    Public Sub SetWidth(ByVal afWidthInches As Single)
        Using loGraphics As Graphics = CreateGraphics()
            Width = CType(afWidthInches * loGraphics.DpiX, Integer)
        End Using
    End Sub

    ''' <summary>
    ''' Pushes the current Redraw value so nested pairs work. Starting from True, two suspends push
    ''' True then False; the first resume restores False and the second restores True.
    ''' </summary>
    Public Sub SuspendRedraw()
        moRedraw.Push(Me.Redraw)
        Me.Redraw = False
    End Sub

    ''' <summary>
    ''' Reads a format from each DataTable column's ExtendedProperties under integer key 0 and
    ''' applies it to grid column Cols.Fixed + index. A string is used as given; a NumberFormatInfo
    ''' becomes F or N plus its decimal digit count.
    ''' </summary>
    Public Sub UpdateColumnFormats()
        Dim loDataTable As DataTable
        Dim liCol As Integer
        Dim lsFormat As String

        loDataTable = TryCast(Me.DataSource, DataTable)
        ' Nothing happens when DataSource is not a DataTable.
        If loDataTable IsNot Nothing Then
            For liCol = 0 To loDataTable.Columns.Count - 1
                If loDataTable.Columns(liCol).ExtendedProperties.ContainsKey(0) Then
                    If TypeOf loDataTable.Columns(liCol).ExtendedProperties(0) Is String Then
                        lsFormat = CType(loDataTable.Columns(liCol).ExtendedProperties(0), String)
                    ElseIf TypeOf loDataTable.Columns(liCol).ExtendedProperties(0) Is NumberFormatInfo Then
                        Dim loNumberFormatInfo As NumberFormatInfo = CType(loDataTable.Columns(liCol).ExtendedProperties(0), NumberFormatInfo)
                        ' With no group separator the format is fixed-point, so 2 decimals gives
                        ' F2; with a separator the same digits give N2, which inserts group
                        ' separators.
                        If loNumberFormatInfo.NumberGroupSeparator.Length = 0 Then
                            lsFormat = "F" & loNumberFormatInfo.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
                        Else
                            lsFormat = "N" & loNumberFormatInfo.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture)
                        End If
                    End If
                    Me.Cols(Me.Cols.Fixed + liCol).Format = lsFormat
                End If
            Next liCol
        End If
    End Sub

End Class
