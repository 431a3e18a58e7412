' Holds one selection's straightedge output: the cropped deviation array, its start and stop
' indices within the whole file, the defect percentage and the defect segments. Analysis creates
' and fills it after each successful Filter.Analyze.
Imports System.Collections.ObjectModel
Imports LORDATIX.Properties

Namespace Analyses.RSE
  Public NotInheritable Class Result
    Inherits TGClass

    Private Enum eProperty
      Acceleration = 1
      Deviation
      StartIndex
      StopIndex
    End Enum

    Public ReadOnly Property DeviationCropped As TGSingleArray
    Public ReadOnly Property UncroppedStartIndex As TGInt32
    Public ReadOnly Property UncroppedStopIndex As TGInt32
    Public ReadOnly Property DeviationPercent As TGSingle
    Friend Property FortranEvent As ZaldaTix.Common.FortranEvent

    Public ReadOnly Property DeviationSegments As ICollection(Of SegmentStats)

    Public Sub New()
      Dim bUsingMetric As Boolean = ZaldaTix.Common.Workspace.Options.UseMetric

      _DeviationCropped = New TGSingleArray(eProperty.Deviation)
      DeviationCropped.InitializeUnits(bUsingMetric, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters)
      Properties.Add(DeviationCropped)

      _UncroppedStartIndex = New TGInt32(eProperty.StartIndex)
      Properties.Add(UncroppedStartIndex)
      _UncroppedStopIndex = New TGInt32(eProperty.StopIndex)
      Properties.Add(UncroppedStopIndex)

      ' Built with ID 0 and not added to Properties, unlike the other values.
      _DeviationPercent = New TGSingle(0)   'not saved

      ' Filled by Utils.FindDefectsPeak during Analysis.Analyze.
      _DeviationSegments = New Collection(Of SegmentStats)
    End Sub

    ''' <summary>
    ''' Segments are outside Properties, so each one is switched after the base call.
    ''' </summary>
    Public Overrides Sub SetUnitSystem(ByVal abMetric As Boolean)
      MyBase.SetUnitSystem(abMetric)

      For Each oPeak As SegmentStats In DeviationSegments
        oPeak.SetUnitSystem(abMetric)
      Next
    End Sub

  End Class
End Namespace
