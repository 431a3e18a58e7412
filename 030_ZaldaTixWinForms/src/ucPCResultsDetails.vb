' Shows a PC analysis's detailed results in four grids: accuracy and repeatability, each for left
' and right. Each grid is filled from a table built by the reports code and hidden when that side
' was not analyzed. UpdateData stores the two minimums in fields before loading the grids. The
' four RowCellStyle handlers read those fields as cells are drawn and bold any score below its
' minimum, using one shared bold font.
Imports ZaldaTix.Reports
Imports DevExpress.XtraGrid.Views.Base
Imports System.Math
Imports System.Drawing
Imports DevExpress.XtraTab
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Data
Imports ZaldaTix.Reports.Analyses
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports ZaldaTix.Common.Analyses.PC
Imports System.Data
Imports Reports = ZaldaTix.Reports.Analyses

Friend NotInheritable Class ucPCResultsDetails

#Region "Variables"

  ''' <summary>
  ''' Minimum accuracy score, set by UpdateData and read by both accuracy grids' style handlers, so
  ''' it must be set before those grids draw.
  ''' </summary>
  Private miMinAccuracy As Single

  ''' <summary>
  ''' Plays the same role as miMinAccuracy for the two repeatability grids.
  ''' </summary>
  Private miMinRepeatability As Single
  ''' <summary>The bold font of the scores below a minimum, made once from the grids' font.</summary>
  Private moBoldFont As System.Drawing.Font


#End Region

#Region "Public methods"

  ''' <summary>
  ''' Unbinds all four grids; the stored minimums and the grids' visibility stay as they were.
  ''' </summary>
  Friend Sub ClearData()
    grdAccuracyLeft.DataSource = Nothing
    grdAccuracyRight.DataSource = Nothing
    grdPrecisionLeft.DataSource = Nothing
    grdPrecisionRight.DataSource = Nothing
  End Sub

#End Region

#Region "Private methods"

  Friend Sub UpdateData(ByVal aoAnalysis As Common.Analyses.PC.Analysis)
    ' The panel stays hidden while the grids reload and refit, and is shown again only at the end.
    pnlResults.Visible = False

    gvAccuracyLeft.ViewCaption = Languages.Strings.AccuracyLeft
    gvAccuracyRight.ViewCaption = Languages.Strings.AccuracyRight
    gvPrecisionLeft.ViewCaption = Languages.Strings.RepeatabilityLeft
    gvPrecisionRight.ViewCaption = Languages.Strings.RepeatabilityRight

    ' The cells are compared with the minimums as stored, as the report and the pass counts do.
    miMinAccuracy = aoAnalysis.MinAccuracy.GetValue()
    miMinRepeatability = aoAnalysis.MinRepeatability.GetValue()
    ' A result set is loaded only when Analyzed is true; otherwise its grid is hidden and keeps
    ' whatever data it last had.
    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Then
      grdAccuracyLeft.Visible = True
      LoadGrid(gvAccuracyLeft, ZaldaTix.Reports.Analyses.PC.Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue()))
      ' PopulateColumns in LoadGrid rebuilds the columns, so the first column must be hidden again
      ' after each load. The count check avoids indexing a table with no columns.
      If gvAccuracyLeft.Columns.Count <> 0 Then
        gvAccuracyLeft.Columns(0).Visible = False
        grdAccuracyLeft.FitToContents()
      End If
    Else
      grdAccuracyLeft.Visible = False
    End If
    If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
      grdAccuracyRight.Visible = True
      LoadGrid(gvAccuracyRight, ZaldaTix.Reports.Analyses.PC.Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, True, aoAnalysis.UseIntervalAdjustment.GetValue()))
      If gvAccuracyRight.Columns.Count <> 0 Then
        gvAccuracyRight.Columns(0).Visible = False
        grdAccuracyRight.FitToContents()
      End If
    Else
      grdAccuracyRight.Visible = False
    End If
    If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue Then
      LoadGrid(gvPrecisionLeft, ZaldaTix.Reports.Analyses.PC.Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue()))
      grdPrecisionLeft.Visible = True
    Else
      grdPrecisionLeft.Visible = False
    End If
    If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue Then
      LoadGrid(gvPrecisionRight, ZaldaTix.Reports.Analyses.PC.Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, True, aoAnalysis.UseIntervalAdjustment.GetValue()))
      grdPrecisionRight.Visible = True
    Else
      grdPrecisionRight.Visible = False
    End If

    pnlResults.Visible = True

  End Sub

  ''' <summary>
  ''' Binds the table and rebuilds the view's columns from it inside BeginUpdate/EndUpdate, so the
  ''' grid redraws once. The view's GridControl must be a DXGridEx, or the casts throw
  ''' InvalidCastException.
  ''' </summary>
  Public Shared Sub LoadGrid(ByVal aoGridView As GridView, ByVal aoDataTable As DataTable)
    aoGridView.GridControl.BeginUpdate()
    aoGridView.GridControl.DataSource = aoDataTable
    aoGridView.PopulateColumns()
    CType(aoGridView.GridControl, DXGridEx).UpdateColumnFormats()
    aoGridView.BestFitColumns()
    CType(aoGridView.GridControl, DXGridEx).FitToContents()
    aoGridView.GridControl.EndUpdate()
  End Sub

  ''' <summary>
  ''' A language change is handled as a full reload, because UpdateData sets the captions and
  ''' rebuilds the tables.
  ''' </summary>
  Friend Sub UpdateLanguage(ByVal aoAnalysis As Common.Analyses.PC.Analysis)
    UpdateData(aoAnalysis)
  End Sub

#End Region

#Region "Events"

  Private Sub gvAccuracyLeft_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvAccuracyLeft.RowCellStyle
    ' Only the column at absolute index 2 is styled, and DBNull cells are skipped because CType
    ' cannot convert them. The test is strict: with a minimum of 0.9, a score of 0.85 turns bold
    ' but 0.9 does not.
    If (e.Column.AbsoluteIndex = 2) AndAlso (Not Convert.IsDBNull(e.CellValue)) Then
      If CType(e.CellValue, Single) < miMinAccuracy Then
        e.Appearance.Font = BoldFont(e.Appearance.Font)
      End If
    End If
  End Sub

  Private Sub gvAccuracyRight_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvAccuracyRight.RowCellStyle
    If (e.Column.AbsoluteIndex = 2) AndAlso (Not Convert.IsDBNull(e.CellValue)) Then
      If CType(e.CellValue, Single) < miMinAccuracy Then
        e.Appearance.Font = BoldFont(e.Appearance.Font)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Follows the accuracy rule, but compares against miMinRepeatability.
  ''' </summary>
  Private Sub gvPrecisionLeft_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvPrecisionLeft.RowCellStyle
    If (e.Column.AbsoluteIndex = 2) AndAlso (Not Convert.IsDBNull(e.CellValue)) Then
      If CType(e.CellValue, Single) < miMinRepeatability Then
        e.Appearance.Font = BoldFont(e.Appearance.Font)
      End If
    End If
  End Sub

  Private Sub gvPrecisionRight_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles gvPrecisionRight.RowCellStyle
    If (e.Column.AbsoluteIndex = 2) AndAlso (Not Convert.IsDBNull(e.CellValue)) Then
      If CType(e.CellValue, Single) < miMinRepeatability Then
        e.Appearance.Font = BoldFont(e.Appearance.Font)
      End If
    End If
  End Sub

#End Region '========================================================================================

  Private Function BoldFont(ByVal aoFont As System.Drawing.Font) As System.Drawing.Font
    ' Built from the first font passed, then returned for every later call whatever font is given.
    If moBoldFont Is Nothing Then moBoldFont = New System.Drawing.Font(aoFont, FontStyle.Bold)
    Return moBoldFont
  End Function

End Class
