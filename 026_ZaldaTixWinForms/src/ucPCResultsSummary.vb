' Shows the results of a PC analysis in up to six grids: left and right repeatability correlations
' and offsets, accuracy, and statistics. UpdateData builds each grid's table through the
' Common.Analyses.PC.Tables helpers and binds it. It sets captions from resource strings and hides
' the repeatability or accuracy grids for sides that were not analyzed. It also stores the
' analysis minimums in two fields, which the RowCellStyle handlers read on every cell paint to
' bold values below them. ClearData unbinds all grids, and UpdateLanguage rebuilds everything
' through UpdateData.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucPCResultsSummary
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Thresholds copied from the analysis in UpdateData and read by the cell-style handlers; they
    ''' hold 0 until the first UpdateData call.
    ''' </summary>
    Private _minAccuracy As Single
    Private _minRepeatability As Single
    ''' <summary>
    ''' Caches one bold font per base font so that per-cell styling reuses Font objects instead of
    ''' creating a new one on every paint.
    ''' </summary>
    Private ReadOnly _boldFonts As New System.Collections.Generic.Dictionary(Of Font, Font)

    ''' <summary>
    ''' Returns the cached bold version of baseFont, creating and storing it on the first request;
    ''' later calls with the same font get the same instance.
    ''' </summary>
    Private Function GetBoldFont(ByVal baseFont As Font) As Font
        Dim bold As Font = Nothing
        If Not Me._boldFonts.TryGetValue(baseFont, bold) Then
            bold = New Font(baseFont, System.Drawing.FontStyle.Bold)
            Me._boldFonts.Add(baseFont, bold)
        End If
        Return bold
    End Function

    ''' <summary>
    ''' Unbinds all six grids only; visibility, captions and the stored thresholds are left as they
    ''' are.
    ''' </summary>
    Friend Sub ClearData()

        Me.grdAccuracy.DataSource = Nothing
        Me.grdLeftCorrelations.DataSource = Nothing
        Me.grdLeftOffsets.DataSource = Nothing
        Me.grdRightCorrelations.DataSource = Nothing
        Me.grdRightOffsets.DataSource = Nothing
        Me.grdStats.DataSource = Nothing

    End Sub

    Friend Sub UpdateData(ByVal analysis As ZaldaTix.Common.Analyses.PC.Analysis)

        ' Hiding the content panel while grids are rebound and resized keeps partial layouts from
        ' showing; it is shown again only at the end, so an exception midway leaves it hidden.
        Me.pnlContent.Visible = False

        'LEFTS AND RIGHTS
        Me.grdLeftCorrelations.AccessibleName = My.Resources.Strings.RepeatabilityLeftCorrelations & " (mm)"
        ' Offset captions append the unit of the analysis's maximum offset, in short form in
        ' parentheses after a space, while correlation captions use a fixed millimetre suffix.
        Me.grdLeftOffsets.AccessibleName = My.Resources.Strings.RepeatabilityLeftOffsets & analysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        Me.grdRightCorrelations.AccessibleName = My.Resources.Strings.RepeatabilityRightCorrelations & " (mm)"
        Me.grdRightOffsets.AccessibleName = My.Resources.Strings.RepeatabilityRightOffsets & analysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        Me.grdAccuracy.AccessibleName = My.Resources.Strings.Accuracy
        Me.grdStats.AccessibleName = My.Resources.Strings.Statistics

        ' View captions copy the accessible names just set, so these assignments must come after
        ' them.
        DirectCast(Me.gvLeftCorrelations, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdLeftCorrelations.AccessibleName
        DirectCast(Me.gvLeftOffsets, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdLeftOffsets.AccessibleName
        DirectCast(Me.gvRightCorrelations, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdRightCorrelations.AccessibleName
        DirectCast(Me.gvRightOffsets, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdRightOffsets.AccessibleName
        DirectCast(Me.gvAccuracy, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdAccuracy.AccessibleName
        DirectCast(Me.gvStats, DevExpress.XtraGrid.Views.Base.BaseView).ViewCaption = Me.grdStats.AccessibleName

        ' Thresholds are captured before any grid is bound, because painting the bound grids calls
        ' RowCellStyle, which compares against them.
        Me._minAccuracy = analysis.MinAccuracy.GetValue
        Me._minRepeatability = analysis.MinRepeatability.GetValue

        ' When a side was not analyzed, its grids keep whatever table they held before; only their
        ' visibility changes.
        If analysis.ResultsRepeatLeft.Analyzed.GetValue Then
            LoadRepeatability(Me.gvLeftCorrelations, Common.Analyses.PC.Tables.CreateCorrelationTable(analysis, analysis.ResultsRepeatLeft))
            LoadRepeatability(Me.gvLeftOffsets, Common.Analyses.PC.Tables.CreateOffsetsTable(analysis, analysis.ResultsRepeatLeft))
            Me.grdLeftCorrelations.Visible = True
            Me.grdLeftOffsets.Visible = True
        Else
            Me.grdLeftCorrelations.Visible = False
            Me.grdLeftOffsets.Visible = False
        End If

        If analysis.ResultsRepeatRight.Analyzed.GetValue Then
            LoadRepeatability(Me.gvRightCorrelations, Common.Analyses.PC.Tables.CreateCorrelationTable(analysis, analysis.ResultsRepeatRight))
            LoadRepeatability(Me.gvRightOffsets, Common.Analyses.PC.Tables.CreateOffsetsTable(analysis, analysis.ResultsRepeatRight))
            Me.grdRightCorrelations.Visible = True
            Me.grdRightOffsets.Visible = True
        Else
            Me.grdRightCorrelations.Visible = False
            Me.grdRightOffsets.Visible = False
        End If

        ' The accuracy grid is visible if either side was analyzed, but its table is still built
        ' and bound below in both cases.
        If analysis.ResultsAccuracyLeft.Analyzed.GetValue Or analysis.ResultsAccuracyRight.Analyzed.GetValue Then
            Me.grdAccuracy.Visible = True
        Else
            Me.grdAccuracy.Visible = False
        End If

        Me.grdAccuracy.BeginUpdate()
        Me.grdAccuracy.DataSource = Common.Analyses.PC.Tables.CreateAccuracyTable(analysis)
        Me.gvAccuracy.PopulateColumns()
        ' Starting at 1 leaves the first column at default alignment and right-aligns the
        ' remaining value columns.
        For i As Integer = 1 To Me.gvAccuracy.Columns.Count - 1
            Me.gvAccuracy.Columns(i).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next
        Me.grdAccuracy.UpdateColumnFormats()
        Me.gvAccuracy.BestFitColumns()
        Me.grdAccuracy.FitToContents()
        Me.grdAccuracy.EndUpdate()

        Me.grdStats.BeginUpdate()
        Me.grdStats.DataSource = Common.Analyses.PC.Tables.CreateStatsTable(analysis)
        Me.gvStats.PopulateColumns()
        For i As Integer = 1 To Me.gvStats.Columns.Count - 1
            Me.gvStats.Columns(i).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next
        Me.gvStats.BestFitColumns()
        Me.grdStats.FitToContents()
        Me.grdStats.EndUpdate()

        Me.pnlContent.Visible = True

    End Sub

    ''' <summary>
    ''' Binds a repeatability table to the view's grid inside a BeginUpdate/EndUpdate pair. It then
    ''' regenerates columns, applies formats, centres every column except the first, and sizes
    ''' columns and grid to fit. The grid must be a LORDATIX.UI.Win.DXGridEx, or the DirectCasts
    ''' throw.
    ''' </summary>
    Public Shared Sub LoadRepeatability(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal dt As System.Data.DataTable)

        view.GridControl.BeginUpdate()
        view.GridControl.DataSource = dt
        ' Alignment is set after PopulateColumns because that call recreates the columns from the
        ' new table.
        view.PopulateColumns()
        DirectCast(view.GridControl, LORDATIX.UI.Win.DXGridEx).UpdateColumnFormats()
        For i As Integer = 1 To view.Columns.Count - 1
            view.Columns(i).AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            view.Columns(i).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Next
        ' Fitting runs after formats and alignment so that widths reflect the final displayed
        ' text.
        view.BestFitColumns()
        DirectCast(view.GridControl, LORDATIX.UI.Win.DXGridEx).FitToContents()
        view.GridControl.EndUpdate()

    End Sub

    Friend Sub UpdateLanguage(ByVal analysis As ZaldaTix.Common.Analyses.PC.Analysis)

        ' Captions come from resource strings, so a full rebuild picks up the current language.
        Me.UpdateData(analysis)

    End Sub

    Private Sub gvLeftCorrelations_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvLeftCorrelations.RowCellStyle
        ' AbsoluteIndex is converted to Boolean, so column 0 (False) is never checked and only
        ' columns from index 1 on can turn bold. The value is compared as Single against the
        ' minimum, and DBNull cells are skipped before CSng can throw.
        If e.Column.AbsoluteIndex Then
            ' With _minRepeatability at 0.95, a cell of 0.93 turns bold, while 0.95 stays normal
            ' because the comparison is strict.
            If Not System.Convert.IsDBNull(e.CellValue) AndAlso CSng(e.CellValue) < Me._minRepeatability Then
                e.Appearance.Font = Me.GetBoldFont(e.Appearance.Font)
            End If
        End If
    End Sub

    Private Sub gvRightCorrelations_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvRightCorrelations.RowCellStyle
        ' Same rule as the left correlations, checked against the same repeatability minimum.
        If e.Column.AbsoluteIndex Then
            If Not System.Convert.IsDBNull(e.CellValue) AndAlso CSng(e.CellValue) < Me._minRepeatability Then
                e.Appearance.Font = Me.GetBoldFont(e.Appearance.Font)
            End If
        End If
    End Sub

    Private Sub gvAccuracy_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvAccuracy.RowCellStyle
        If e.Column.AbsoluteIndex Then
            ' Accuracy cells compare with _minAccuracy instead; with a minimum of 90, a value of
            ' 89.5 becomes bold.
            If Not System.Convert.IsDBNull(e.CellValue) AndAlso CSng(e.CellValue) < Me._minAccuracy Then
                e.Appearance.Font = Me.GetBoldFont(e.Appearance.Font)
            End If
        End If
    End Sub

End Class
End Namespace
