Imports System.Linq
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Workspace
Imports C1.Win.C1Chart

'''-----------------------------------------------------------------------------
''' <summary>
''' Symbols along the profile confined by the points the joints with a line along the 
''' profile for the joint points below the profile.
''' </summary>
''' <remarks></remarks>
Public Class JointLocationChart

#Region " shared methods "

    ''' <summary>
    ''' Draws joint and crack symbols at their elevation on an existing profile chart. The chart is
    ''' found by tag and updated in place, so calling this again replaces the points instead of
    ''' adding more series.
    ''' </summary>
    Public Shared Sub Draw(ByVal aoChart As LORDATIX.UI.Win.ChartEx, ByVal aFile As LORDATIX.Profiles.DataFile, ByVal aProfile As LORDATIX.Profiles.Profile, ByVal aUnits As UnitInformation)
        Dim loPointsSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
        ' Holds a fractional location index. A joint can sit between two samples.
        Dim liLocationIndex As Double
        'Lists to hold the x and y value pairs (location and elevation of the joint)
        Dim laXValues As New List(Of Double)(aProfile.Joints.Count)
        Dim laElevations As New List(Of Double)(aProfile.Joints.Count)
        'Local copies of the units
        Dim leDistanceUnit As eUnit = aUnits.DistanceUnit
        Dim leElevationUnit As eUnit = aUnits.ElevationUnit

        'Suppress the painting so there aren't repeated screen updates as the elements are changed
        aoChart.SuspendPainting()

        'Get the series for the points
        For Each loSeries As C1.Win.C1Chart.ChartDataSeries In aoChart.ChartGroups.Group0.ChartData.SeriesList
            ' Series are matched by Tag, so the tag strings must stay the same as the ones
            ' assigned when the series are created below.
            If CType(loSeries.Tag, String) = "joints" Then
                loPointsSeries = loSeries
                Exit For
            End If
        Next

        'Create a series for the points if it doesn't exist
        If loPointsSeries Is Nothing Then
            ' Style is set only when the series is created. A reused series keeps its existing
            ' look.
            loPointsSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loPointsSeries.LegendEntry = True
            loPointsSeries.Label = Languages.Strings.Joint
            loPointsSeries.LineStyle.Pattern = LinePatternEnum.None
            loPointsSeries.SymbolStyle.OutlineColor = Drawing.Color.ForestGreen
            loPointsSeries.SymbolStyle.OutlineWidth = 1
            loPointsSeries.SymbolStyle.Color = Drawing.Color.FromArgb(150, Drawing.Color.Lime)
            loPointsSeries.SymbolStyle.Shape = SymbolShapeEnum.Dot
            loPointsSeries.SymbolStyle.Size = 7
            loPointsSeries.Tag = "joints"
        End If

        'Get the points to add to the series
        For Each loJoint In aProfile.Joints.Where(Function(item) item.JointNote.GetValue = eJointNote.Joint)
            Dim ldValue As Double
            'Get the location index
            liLocationIndex = loJoint.LocationIndex.GetValue
            'Get the location in traditional units
            If aUnits.UsingMileposts Then
                ' The X value must use the same location scale as the profile already on the
                ' chart, either mileposts or distance in the chosen unit.
                ldValue = aFile.GetMilepost(liLocationIndex)
            Else
                ldValue = aFile.GetDistance(liLocationIndex, leDistanceUnit)
            End If
            'Add the location to the list of locations
            laXValues.Add(ldValue)
            'Get the y value based on the location
            ldValue = FindElevation(aProfile.Elevation, liLocationIndex, leElevationUnit)
            'Add the elevation to the list of elevations
            laElevations.Add(ldValue)
        Next

        ' copy the points into the series
        loPointsSeries.X.CopyDataIn(laXValues.ToArray)
        ' With no joints, empty arrays are copied in, so the series ends up with no points.
        loPointsSeries.Y.CopyDataIn(laElevations.ToArray)
        ' Resetting is required. If the series were left set, the crack lookup would fall through
        ' with the joints series still selected and the crack points would overwrite the joints.
        loPointsSeries = Nothing
        ' The lists are reused for the cracks. Clearing them keeps joint points out of the crack
        ' series.
        laXValues.Clear()
        laElevations.Clear()

        'Get the series for the cracks
        For Each loSeries As C1.Win.C1Chart.ChartDataSeries In aoChart.ChartGroups.Group0.ChartData.SeriesList
            If CType(loSeries.Tag, String) = "cracks" Then
                loPointsSeries = loSeries
                Exit For
            End If
        Next

        'Create a series for the cracks if it doesn't exist
        If loPointsSeries Is Nothing Then
            loPointsSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries
            loPointsSeries.LegendEntry = True
            loPointsSeries.Label = Languages.Strings.Crack
            loPointsSeries.LineStyle.Pattern = LinePatternEnum.None
            loPointsSeries.SymbolStyle.Color = Drawing.Color.FromArgb(200, Drawing.Color.Orange)
            loPointsSeries.SymbolStyle.OutlineColor = Drawing.Color.Chocolate
            loPointsSeries.SymbolStyle.OutlineWidth = 1
            loPointsSeries.SymbolStyle.Shape = SymbolShapeEnum.Star
            loPointsSeries.SymbolStyle.Size = 8
            loPointsSeries.Tag = "cracks"
        End If

        'Get the points to add to the series
        For Each loJoint In aProfile.Joints.Where(Function(item) item.JointNote.GetValue = eJointNote.Crack)
            Dim ldValue As Double
            'Get the location index
            liLocationIndex = loJoint.LocationIndex.GetValue
            'Get the location in traditional units
            If aUnits.UsingMileposts Then
                ldValue = aFile.GetMilepost(liLocationIndex)
            Else
                ldValue = aFile.GetDistance(liLocationIndex, leDistanceUnit)
            End If
            'Add the location to the list of locations
            laXValues.Add(ldValue)
            'Get the y value based on the location
            ldValue = FindElevation(aProfile.Elevation, liLocationIndex, leElevationUnit)
            'Add the elevation to the list of elevations
            laElevations.Add(ldValue)
        Next

        ' copy the points into the series
        loPointsSeries.X.CopyDataIn(laXValues.ToArray)
        ' Only notes equal to Joint or Crack are plotted. Items with any other note are ignored.
        loPointsSeries.Y.CopyDataIn(laElevations.ToArray)
        ' Update the chart image.
        aoChart.UpdateImage()

        'estimate the maximum length of the annotation numbers.
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

        'turn back on the screen updating for the control
        aoChart.ResumePainting()

    End Sub

    ''' <summary>
    ''' Linearly interpolates the elevation at a fractional sample index. Both neighbouring indices
    ''' must be valid elevation indices. For example, index 10.25 with elevation 2.0 at 10 and 2.4
    ''' at 11 gives 2.0 + 0.25 × 0.4 = 2.1.
    ''' </summary>
    Private Shared Function FindElevation(ByVal aElevations As LORDATIX.Properties.TGSingleArray, ByVal aLocationIndex As Double, ByVal aUnit As LORDATIX.Units.eUnit) As Double
        Dim lnIndex1 As Integer = CInt(Math.Floor(aLocationIndex))
        Dim lnIndex2 As Integer = CInt(Math.Ceiling(aLocationIndex))
        Dim lnElev1 As Single
        Dim lnElevation As Double

        ' A whole-number index has equal floor and ceiling. Reading it directly also avoids
        ' dividing by zero.
        If lnIndex1 = lnIndex2 Then
            'aLocationIndex fell right on a line so it can be found directly
            lnElevation = aElevations.GetValue(lnIndex1, aUnit)
        Else
            'Need to find the value between the lines.
            lnElev1 = aElevations.GetValue(lnIndex1, aUnit)
            ' The two indices always differ by exactly 1 here, so this is the elevation change per
            ' sample.
            Dim liSlope As Double = (aElevations.GetValue(lnIndex2, aUnit) - lnElev1) / (lnIndex2 - lnIndex1)
            lnElevation = lnElev1 + (aLocationIndex - lnIndex1) * liSlope
        End If
        Return lnElevation
    End Function

#End Region

End Class
