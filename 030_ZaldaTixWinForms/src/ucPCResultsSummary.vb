' Shows the results summary of a PC analysis as a set of DevExpress grids. Left and right
' repeatability each get correlations, offsets and adjusted-interval grids, and there are also
' accuracy, adjusted-interval accuracy and statistics grids. UpdateData takes an analysis and sets
' each grid's accessible name and view caption from the current language strings and units. It
' then builds each table through the report Tables helpers and shows or hides grids according to
' which results were analyzed. It stores the analysis's minimum accuracy and repeatability first,
' and the RowCellStyle handlers read those fields while cells paint to bold values below them.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports pcAnalyses = ZaldaTix.Common.Analyses.PC
Imports prr = ZaldaTix.Reports.Analyses.PC

Friend NotInheritable Class ucPCResultsSummary

    ''' <summary>
    ''' The thresholds used for bolding, as stored in the analysis; they are set by UpdateData.
    ''' </summary>
    Private miMinAccuracy As Single
    Private miMinRepeatability As Single
    ''' <summary>The bold font of the cells below a minimum, made once from the grids' font.</summary>
    Private moBoldFont As System.Drawing.Font

    ''' <summary>
    ''' Unbinds the accuracy, statistics and the four correlation and offset grids; captions,
    ''' visibility, the adjusted-interval grids and the stored thresholds are left as they are.
    ''' </summary>
    Friend Sub ClearData()
        Me.grdAccuracy.DataSource = Nothing
        Me.grdLeftCorrelations.DataSource = Nothing
        Me.grdLeftOffsets.DataSource = Nothing
        Me.grdRightCorrelations.DataSource = Nothing
        Me.grdRightOffsets.DataSource = Nothing
        Me.grdStats.DataSource = Nothing
    End Sub

    Friend Sub UpdateData(ByVal aoAnalysis As pcAnalyses.Analysis)
        ' The content panel stays hidden until every grid has been rebound and sized, and it is
        ' shown again only at the end of the method, so a half-built summary is not displayed.
        Me.pnlContent.Visible = False

        'Define grid names
        Me.grdLeftCorrelations.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityLeftCorrelations & " (%)"
        ' Offset captions pick millimetres or inches from UsingMetric, while the interval captions
        ' below pick centimetres or inches from the unit of MaximumOffset; the two flags are read
        ' separately.
        Me.grdLeftOffsets.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityLeftOffsets & LORDATIX.Units.UnitConversion.Units(If(aoAnalysis.UsingMetric, LORDATIX.Units.eUnit.Millimeters, LORDATIX.Units.eUnit.Inches)).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        If aoAnalysis.MaximumOffset.Unit.Metric Then
            Me.grdLeftAdjustedIntervals.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityLeftIntervals & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Centimeters).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Else
            Me.grdLeftAdjustedIntervals.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityLeftIntervals & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Inches).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If
        ' The view caption copies the accessible name, so the header text and the accessible name
        ' stay the same.
        Me.gvLeftAdjustedIntervals.ViewCaption = Me.grdLeftAdjustedIntervals.AccessibleName
        Me.grdRightCorrelations.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityRightCorrelations & " (%)"
        Me.grdRightOffsets.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityRightOffsets & LORDATIX.Units.UnitConversion.Units(If(aoAnalysis.UsingMetric, LORDATIX.Units.eUnit.Millimeters, LORDATIX.Units.eUnit.Inches)).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        If aoAnalysis.MaximumOffset.Unit.Metric Then
            Me.grdRightAdjustedIntervals.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityRightIntervals & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Centimeters).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Else
            Me.grdRightAdjustedIntervals.AccessibleName = ZaldaTix.Languages.Strings.RepeatabilityRightIntervals & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Inches).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If
        Me.gvRightAdjustedIntervals.ViewCaption = Me.grdRightAdjustedIntervals.AccessibleName

        Me.grdAccuracy.AccessibleName = ZaldaTix.Languages.Strings.Accuracy
        Me.grdStats.AccessibleName = ZaldaTix.Languages.Strings.Statistics
        Me.gvLeftCorrelations.ViewCaption = Me.grdLeftCorrelations.AccessibleName
        Me.gvLeftOffsets.ViewCaption = Me.grdLeftOffsets.AccessibleName
        Me.gvRightCorrelations.ViewCaption = Me.grdRightCorrelations.AccessibleName
        Me.gvRightOffsets.ViewCaption = Me.grdRightOffsets.AccessibleName
        Me.gvAccuracy.ViewCaption = Me.grdAccuracy.AccessibleName
        Me.gvStats.ViewCaption = Me.grdStats.AccessibleName

        ' Setup the repeatibility and accuracy bolding
        Me.miMinAccuracy = aoAnalysis.MinAccuracy.GetValue
        ' Both minimums are stored before any grid is bound, so when the correlation and accuracy
        ' grids paint they compare against this analysis's values.
        Me.miMinRepeatability = aoAnalysis.MinRepeatability.GetValue

        ' When the left side was not analyzed its tables are not rebuilt and all three grids are
        ' hidden; the adjusted-interval grid is shown only if UseIntervalAdjustment is also set.
        If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue Then
            ' Update the repeatability datasources
            ucPCResultsSummary.LoadRepeatability(Me.gvLeftCorrelations, Reports.Analyses.PC.Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft))
            ucPCResultsSummary.LoadRepeatability(Me.gvLeftOffsets, Reports.Analyses.PC.Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft))
            ucPCResultsSummary.LoadRepeatability(Me.gvLeftAdjustedIntervals, Reports.Analyses.PC.Tables.CreateRepeatabilityIntervalTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft))

            Me.grdLeftCorrelations.Visible = True
            Me.grdLeftOffsets.Visible = True
            Me.grdLeftAdjustedIntervals.Visible = aoAnalysis.UseIntervalAdjustment.GetValue
        Else
            Me.grdLeftCorrelations.Visible = False
            Me.grdLeftOffsets.Visible = False
            Me.grdLeftAdjustedIntervals.Visible = False
        End If

        ' Mirrors the left side for the right repeatability results.
        If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue Then
            ' Update the repeatability datasources
            ucPCResultsSummary.LoadRepeatability(Me.gvRightCorrelations, Reports.Analyses.PC.Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight))
            ucPCResultsSummary.LoadRepeatability(Me.gvRightOffsets, Reports.Analyses.PC.Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight))
            ucPCResultsSummary.LoadRepeatability(Me.gvRightAdjustedIntervals, Reports.Analyses.PC.Tables.CreateRepeatabilityIntervalTable(aoAnalysis, aoAnalysis.ResultsRepeatRight))

            Me.grdRightCorrelations.Visible = True
            Me.grdRightOffsets.Visible = True
            Me.grdRightAdjustedIntervals.Visible = aoAnalysis.UseIntervalAdjustment.GetValue
        Else
            Me.grdRightCorrelations.Visible = False
            Me.grdRightOffsets.Visible = False
            Me.grdRightAdjustedIntervals.Visible = False
        End If

        ' The accuracy grid shows if either side was analyzed, but its table is rebuilt below even
        ' when the grid stays hidden.
        If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue Then
            Me.grdAccuracy.Visible = True
        Else
            Me.grdAccuracy.Visible = False
        End If

        Me.grdAccuracy.BeginUpdate()
        Me.grdAccuracy.DataSource = prr.Tables.CreateAccuracyTable(aoAnalysis)
        ' Right align all except first column
        Me.gvAccuracy.PopulateColumns()
        ' Column 0 holds the row label, so the loop starts at 1; for example, a table with four
        ' columns right-aligns indexes 1 to 3. The columns exist only after PopulateColumns, so
        ' alignment must come after it.
        For lii As Integer = 1 To Me.gvAccuracy.Columns.Count - 1
            Me.gvAccuracy.Columns(lii).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next
        ' Formatting, best fit and FitToContents run between BeginUpdate and EndUpdate, so the
        ' grid repaints once, after it has been sized.
        Me.grdAccuracy.UpdateColumnFormats()
        Me.gvAccuracy.BestFitColumns()
        Me.grdAccuracy.FitToContents()
        Me.grdAccuracy.EndUpdate()

        If aoAnalysis.MaximumOffset.Unit.Metric Then
            Me.grdAdjustedIntervalAccuracy.AccessibleName = ZaldaTix.Languages.Strings.Accuracy & " - " & ZaldaTix.Languages.Strings.AdjustedInterval & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Centimeters).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Else
            Me.grdAdjustedIntervalAccuracy.AccessibleName = ZaldaTix.Languages.Strings.Accuracy & " - " & ZaldaTix.Languages.Strings.AdjustedInterval & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Inches).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If

        Me.gvAdjustedIntervalAccuracy.ViewCaption = Me.grdAdjustedIntervalAccuracy.AccessibleName

        'add a check for useIntervalAdjustment Property
        If aoAnalysis.UseIntervalAdjustment.GetValue AndAlso (aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue) Then
            Me.grdAdjustedIntervalAccuracy.Visible = True
        Else
            Me.grdAdjustedIntervalAccuracy.Visible = False
        End If
        'Form new dt
        Me.grdAdjustedIntervalAccuracy.BeginUpdate()
        Me.grdAdjustedIntervalAccuracy.DataSource = prr.Tables.CreateAccuracyIntervalTable(aoAnalysis)
        ' Right align all except first column
        Me.gvAdjustedIntervalAccuracy.PopulateColumns()
        For lii As Integer = 1 To Me.gvAccuracy.Columns.Count - 1
            Me.gvAdjustedIntervalAccuracy.Columns(lii).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next
        Me.grdAdjustedIntervalAccuracy.UpdateColumnFormats()
        Me.gvAdjustedIntervalAccuracy.BestFitColumns()
        Me.grdAdjustedIntervalAccuracy.FitToContents()
        Me.grdAdjustedIntervalAccuracy.EndUpdate()

        Me.grdStats.BeginUpdate()
        ' The statistics table is rebuilt on every call, and this method never hides the grid;
        ' unlike the accuracy grids, no UpdateColumnFormats call is made here.
        Me.grdStats.DataSource = prr.Tables.CreateStatsTable(aoAnalysis)
        ' Right align all except first column
        Me.gvStats.PopulateColumns()
        For lii As Integer = 1 To Me.gvStats.Columns.Count - 1
            Me.gvStats.Columns(lii).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Next
        Me.gvStats.BestFitColumns()
        Me.grdStats.FitToContents()
        Me.grdStats.EndUpdate()

        Me.pnlContent.Visible = True
    End Sub

    ''' <summary>
    ''' Binds a table to a grid view's control and lays it out. Columns are regenerated from the
    ''' table and formatted, every column except the label column is centred, and then the columns
    ''' are best-fitted and the control is sized to them. The control must be a DXGridEx, or the
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Public Shared Sub LoadRepeatability(ByVal aoGridView As GridView, ByVal aoDataTable As DataTable)
        aoGridView.GridControl.BeginUpdate()
        aoGridView.GridControl.DataSource = aoDataTable

        aoGridView.PopulateColumns()
        DirectCast(aoGridView.GridControl, DXGridEx).UpdateColumnFormats()
        '-- Center align all except first column
        For lii As Integer = 1 To aoGridView.Columns.Count - 1
            aoGridView.Columns(lii).AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            aoGridView.Columns(lii).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Next

        aoGridView.BestFitColumns()
        DirectCast(aoGridView.GridControl, DXGridEx).FitToContents()
        aoGridView.GridControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Captions are built from the language strings inside UpdateData, so a language change is
    ''' applied by rebuilding everything from the same analysis.
    ''' </summary>
    Friend Sub UpdateLanguage(ByVal aoAnalysis As pcAnalyses.Analysis)
        UpdateData(aoAnalysis)
    End Sub

    ''' <summary>
    ''' Bolds a correlation below the repeatability minimum. With a minimum of 95, a cell of 93.2
    ''' turns bold, while 95 stays normal because the test is &gt;=. The label column and DBNull
    ''' cells return early, before CSng, which cannot convert DBNull.
    ''' </summary>
    Private Sub gvLeftCorrelations_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvLeftCorrelations.RowCellStyle
        If e.Column.AbsoluteIndex = 0 Then Return
        If Convert.IsDBNull(e.CellValue) Then Return
        If CSng(e.CellValue) >= miMinRepeatability Then Return
        e.Appearance.Font = BoldFont(e.Appearance.Font)
    End Sub

    ''' <summary>
    ''' Same rule as the left grid, sharing the one stored repeatability minimum.
    ''' </summary>
    Private Sub gvRightCorrelations_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvRightCorrelations.RowCellStyle
        If e.Column.AbsoluteIndex = 0 Then Return
        If Convert.IsDBNull(e.CellValue) Then Return
        If CSng(e.CellValue) >= miMinRepeatability Then Return
        e.Appearance.Font = BoldFont(e.Appearance.Font)
    End Sub

    ''' <summary>
    ''' Accuracy cells are compared with the accuracy minimum instead; the adjusted-interval
    ''' accuracy and statistics grids have no such handler, so they never bold.
    ''' </summary>
    Private Sub gvAccuracy_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvAccuracy.RowCellStyle
        If e.Column.AbsoluteIndex = 0 Then Return
        If Convert.IsDBNull(e.CellValue) Then Return
        If CSng(e.CellValue) >= miMinAccuracy Then Return
        e.Appearance.Font = BoldFont(e.Appearance.Font)
    End Sub

    Private Function BoldFont(ByVal aoFont As System.Drawing.Font) As System.Drawing.Font
        ' The bold font is built from whichever font arrives first and then reused for every later
        ' cell, whatever font is passed in.
        If moBoldFont Is Nothing Then moBoldFont = New System.Drawing.Font(aoFont, FontStyle.Bold)
        Return moBoldFont
    End Function

End Class
