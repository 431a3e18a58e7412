Imports System.Linq
Imports System.Collections.ObjectModel
Imports C1.Win.C1Chart
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common

'''-----------------------------------------------------------------------------
''' <summary>
''' Draws a symbol chart of the spacing between joints with a hint of the nominal
''' joint spacing drawn as a horizonal line.
''' </summary>
''' <remarks></remarks>
Public Class JointSpacingChart

#Region " shared methods "

    ''' <summary>
    ''' Draws the nominal spacing as a horizontal line from aMinX to aMaxX at height aSpacing. The
    ''' series is found by its "nominal" tag and reused, so repeated calls move the line and do not
    ''' add another one.
    ''' </summary>
    Public Shared Sub DrawNominalSpacing(ByVal aChart As LORDATIX.UI.Win.ChartEx, ByVal aSpacing As TGSingle, ByVal aMinX As Double, ByVal aMaxX As Double)
        Dim lVals(0 To 1) As Double
        Dim lsngVal As Double
        Dim loNominalSeries As C1.Win.C1Chart.ChartDataSeries = Nothing

        'Suppress the painting so there aren't repeated screen updates as the elements are changed
        aChart.SuspendPainting()

        'Get the current series for the symbols
        For Each loSeries As C1.Win.C1Chart.ChartDataSeries In aChart.ChartGroups.Group0.ChartData.SeriesList
            If CType(loSeries.Tag, String) = "nominal" Then
                loNominalSeries = loSeries
                Exit For
            End If
        Next

        If loNominalSeries Is Nothing Then
            loNominalSeries = aChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loNominalSeries.LegendEntry = True
            ' The label is built only when the series is first created.
            loNominalSeries.Label = String.Format("{0} ({1:f2} {2})", Languages.Strings.NominalJointSpacing,
                                           aSpacing.GetValue, aSpacing.Unit)
            loNominalSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
            loNominalSeries.LineStyle.Color = Drawing.Color.Green
            loNominalSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
            loNominalSeries.LineStyle.Thickness = 2
            ' Two points are enough for a straight horizontal line.
            loNominalSeries.PointData.Length = 2
            loNominalSeries.Tag = "nominal"
        End If

        lVals(0) = aMinX
        lVals(1) = aMaxX
        loNominalSeries.X.CopyDataIn(lVals)

        lsngVal = aSpacing.GetValue
        lVals(0) = lsngVal
        lVals(1) = lsngVal
        loNominalSeries.Y.CopyDataIn(lVals)

        'turn back on the screen updating for the control
        aChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Rebuilds the chart from scratch with one symbol per joint, plotted at the joint's location
    ''' with its spacing as the Y value.
    ''' </summary>
    Public Shared Sub DrawSpacing(ByVal aChart As LORDATIX.UI.Win.ChartEx, ByVal aFile As DataFile,
                                  ByVal aJoints As JointCollection, ByVal aUnits As UnitInformation,
                                  ByVal aPrinting As Boolean)
        Dim loSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
        'Lists to hold the x and y value pairs (location and spacing)
        Dim laXValues As New List(Of Double)(aJoints.Count)
        Dim laSpacingValues As New List(Of Double)(aJoints.Count)
        'Local copy of the distance unit
        Dim leDistanceUnit As eUnit = Workspace.Project.DistanceUnit
        Dim leSpacingUnit As eUnit
        Dim loFormat As LORDATIX.UI.Win.ChartTemplate = Utils.GetChartTemplate(aPrinting)
        Dim loSpacings As ReadOnlyDictionary(Of String, Double)

        ' Spacing is shown in meters for metric projects and feet otherwise. The Y axis label uses
        ' the same unit.
        If Workspace.Project.UsingMetric.GetValue Then
            leSpacingUnit = eUnit.Meters
        Else
            leSpacingUnit = eUnit.Feet
        End If

        ' The sample interval is passed in the spacing unit, matching the unit on the Y axis
        ' label.
        loSpacings = aJoints.GetJointSpacings(aFile.SampleInterval.GetValue(leSpacingUnit))

        'Suppress the painting so there aren't repeated screen updates as the elements are changed
        aChart.SuspendPainting()
        ' Initialize resets the chart, which is why the series below is always added new rather
        ' than looked up by tag.
        aChart.Initialize(True, loFormat)

        aChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
        ' Keeps zero as the axis baseline so spacings are compared from zero.
        aChart.ChartArea.AxisY.Min = 0
        aChart.ChartArea.AxisY.Text = Languages.Strings.JointSpacing &
            UnitConversion.Units(leSpacingUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)

        aChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
        aChart.Legend.Visible = True

        'Put the values in the series
        loSeries = aChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
        loSeries.Label = Languages.Strings.JointSpacing
        loSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
        loSeries.SymbolStyle.OutlineColor = Drawing.Color.DarkBlue
        loSeries.SymbolStyle.OutlineWidth = 1
        loSeries.SymbolStyle.Color = Drawing.Color.LightSkyBlue
        loSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
        loSeries.SymbolStyle.Size = 8

        ' Only items noted as Joint are plotted. Cracks are excluded from the spacing chart.
        For Each loItem In aJoints.Where(Function(item) item.JointNote.GetValue = eJointNote.Joint)
            Dim ldValue As Double
            Dim liLocationIndex As Double = loItem.LocationIndex.GetValue
            If aUnits.UsingMileposts Then
                ldValue = aFile.GetMilepost(liLocationIndex)
            Else
                ldValue = aFile.GetDistance(liLocationIndex, leDistanceUnit)
            End If
            laXValues.Add(ldValue)
            ' Every plotted joint's Key must be present in the spacing dictionary, otherwise the
            ' indexer throws KeyNotFoundException.
            laSpacingValues.Add(loSpacings(loItem.Key))
        Next
        If laXValues.Count > 0 Then
            loSeries.X.CopyDataIn(laXValues.ToArray)
            loSeries.Y.CopyDataIn(laSpacingValues.ToArray)
        End If
        aChart.ArrangeElements()

        aChart.FormatAxisAnnotation(AxisIdEnum.X)
        aChart.FormatAxisAnnotation(AxisIdEnum.Y)

        'turn back on the screen updating for the control
        aChart.ResumePainting()

    End Sub

#End Region

End Class
