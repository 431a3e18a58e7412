' Computes a faulting value for each joint in a set of segments by passing the profile's
' elevations and the joints' distances to a native routine, then writing each result back onto its
' joint. Distances are measured from StartLocationIndex and scaled by SampleInterval. Results are
' converted to inches unless the metric flag was given at construction. SampleInterval,
' JointWindow and StartLocationIndex must be set before RunFilter is called.
Imports Microsoft.Extensions.Logging
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace Analyses.AFM
    Friend NotInheritable Class Filter

#Region "Private"
        ''' <summary>
        ''' Data files keyed by the selection's file key; one is looked up per RunFilter call.
        ''' </summary>
        Private ReadOnly moFiles As IReadOnlyDictionary(Of String, DataFile)

        Private ReadOnly _Logger As ILogger(Of Filter)
#End Region

#Region "Properties"
        Private Property UsingMetric As Boolean

        Friend Property SampleInterval As Single

        Friend Property JointWindow As Single

        Friend Property StartLocationIndex As Double
#End Region

#Region " Methods "
        '***********************************************************************
        '*  Name: RunFilter
        '*  Type: Function
        '*  Parameters: aoSelection
        '*               Selected Profile to filter.
        '*              aoSegments
        '*               Segments containing the joints.
        '*  Returns:  True when the faulting has been calculated.
        '*  Throws: None
        '*  Description: This function calculates faulting for each joint 
        '*               in the segments.
        '***********************************************************************
        Friend Function RunFilter(aoSelection As SelectedProfile, aoSegments As SegmentCollection) As Boolean
            Dim lafElevations As Single()
            Dim lafFaulting As Single()
            Dim loFile As DataFile

            ' Distances are collected in segment-then-joint order, and the write-back loop below
            ' walks the same order, so result i belongs to joint i. Example: SampleInterval 0.25,
            ' LocationIndex 1040 and StartLocationIndex 1000 give 0.25 × 40 = 10.0.
            Dim laoLocation As New List(Of Double)
            For Each loSegment As Segment In aoSegments
                For Each loJoint As Joint In loSegment.Joints
                    laoLocation.Add(SampleInterval * (loJoint.LocationIndex.GetValue - StartLocationIndex))
                Next
            Next
            Dim ldLocation = laoLocation.ToArray
            ' The native routine receives locations in meters, as SampleInterval already is.

            ReDim lafFaulting(ldLocation.Length - 1)

            ' This lookup sits outside the Try, so a failure here reaches the caller instead of
            ' being logged.
            loFile = moFiles(aoSelection.FileKey.GetValue)
            lafElevations = loFile.GetElevationArray(aoSelection.ProfileKey.GetValue, aoSelection.SectionKey.GetValue, eUnit.Millimeters)

            Dim leError As New FortranEvent
            Try
                ' A return of 1 means success. Any other value logs the error event, and the
                ' function falls through to return False. Elevations are passed in millimeters.
                If NativeMethods.JointFaultDllDrv(lafElevations.Length, ldLocation.Length, SampleInterval, JointWindow, lafElevations, ldLocation, lafFaulting, leError) = 1 Then
                    If Not UsingMetric Then UnitConversion.ConvertArray(lafFaulting, eUnit.Millimeters, eUnit.Inches)

                    'Loop through each joint
                    Dim liIndex As Integer
                    For Each loSegment As Segment In aoSegments
                        For Each loJoint As Joint In loSegment.Joints
                            ' A joint that is not an AfmJoint fails this cast and is caught below,
                            ' after earlier joints have already been updated.
                            CType(loJoint, AfmJoint).Faulting.SetValue(lafFaulting(liIndex))
                            liIndex += 1
                        Next
                    Next

                    Return True
                Else
                    Instrumentation.AddError(leError, _Logger)
                End If
            Catch ex As Exception
                ' Exceptions are logged, not rethrown, so the caller only sees False.
                Instrumentation.AddException(ex, _Logger)
            End Try
        End Function
#End Region

#Region " Constructors "
        Friend Sub New(abUsingMetric As Boolean, aoFiles As IReadOnlyDictionary(Of String, DataFile))
            moFiles = aoFiles
            UsingMetric = abUsingMetric
            _Logger = Instrumentation.LoggerFactory.CreateLogger(Of Filter)
        End Sub
#End Region

    End Class
End Namespace
