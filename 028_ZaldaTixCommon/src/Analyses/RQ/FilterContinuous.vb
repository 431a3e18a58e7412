' Runs the continuous ride quality filter in a native library over one profile, or over a left and
' right pair, and packs the output into a ResultsContinuous. The caller sets the write-only setup
' properties first. Their fields feed the native call and the result's uncropped index range, and
' unset fields keep their type defaults. After a status of 1, the filtered series is stored, the
' leave-out flags are extended when the lite leveler is on, and Globals.FindDefectsPeak fills the
' deviation segments. Any other status records the native event, a caught exception is logged, and
' both of those paths return Nothing.
Imports System.Runtime.InteropServices

Namespace Analyses.RQ

    ''' <summary>
    ''' Filters RQ Index values for a specified range.
    ''' </summary>
    Friend NotInheritable Class FilterContinuous

        #Region "Declarations"

        ''' <summary>
        ''' Single-profile native routine that writes one filtered value per sample into
        ''' rasegmentdata; the code treats a return of 1 as success and otherwise reads
        ''' rbandeventid.
        ''' </summary>
        Private Declare Function ridecon_dlldrv Lib "TGF_PV3.dll" ( _
            <[In]()> ByVal ieliteleveloffsetadjust As eLORDATIXYesNo, _
            <[In]()> ByVal rbandstart As Single, _
            <[In]()> ByVal rbandinc As Single, _
            <[In]()> ByVal ieqttype As RQIndexType.eRQType, _
            <[In]()> ByVal iensampledatasize As Integer, _
            <[In]()> ByVal rasampledata As Single(), _
            <Out()> ByVal rasegmentdata As Single(), _
            <Out()> ByRef rbandeventid As FortranEvent) As Integer

        ''' <summary>
        ''' Two-profile native routine taking left and right profiles with numdata samples each and
        ''' writing its output into rndpcttapr.
        ''' </summary>
        Private Declare Function ridecon2chan_dlldrv Lib "TGF_PV3.dll" ( _
            <[In]()> ByVal sns_enable As eLORDATIXYesNo, _
            <[In]()> ByVal qtype As RQIndexType.eRQType, _
            <[In]()> ByVal numdata As Integer, _
            <[In]()> ByVal left_prf As Single(), _
            <[In]()> ByVal right_prf As Single(), _
            <[In]()> ByVal seg_start As Single, _
            <[In]()> ByVal seg_inc As Single, _
            <Out()> ByVal rndpcttapr As Single(), _
            <Out()> ByRef rbandeventid As FortranEvent) As Integer

        #End Region

        #Region "Constructors"

        Public Sub New()

            MyBase.New()

        End Sub

        #End Region

#Region "Setup"

        ''' <summary>
        ''' Index of the first cropped sample within the uncropped data, used as the offset for the
        ''' result's index range and for defect positions.
        ''' </summary>
        Friend WriteOnly Property UncroppedStartIndex() As Integer
            Set(ByVal value As Integer)
                miUncroppedStartIndex = value
            End Set
        End Property
        Private miUncroppedStartIndex As Integer

        Friend Property QuarterCarExclusionSelection() As RQIndexType.eRQType
            Get
                Return meQuarterCarExclusionSelection
            End Get
            Set(ByVal value As RQIndexType.eRQType)
                meQuarterCarExclusionSelection = value
            End Set
        End Property
        Private meQuarterCarExclusionSelection As RQIndexType.eRQType

        Friend WriteOnly Property WaveLengthIncrement() As Single
            Set(ByVal value As Single)
                mfWaveLengthIncrement = value
            End Set
        End Property
        Private mfWaveLengthIncrement As Single

        Friend WriteOnly Property HalfFilterDistance() As Single
            Set(ByVal value As Single)
                mfHalfFilterDistance = value
            End Set
        End Property
        Private mfHalfFilterDistance As Single

        ''' <summary>
        ''' Stored as the yes/no enum the native routines take; when it is yes, RunFilter also flags
        ''' the tail of the leave-out data.
        ''' </summary>
        Friend WriteOnly Property IsLiteLevelerEnabled() As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    meLiteLeveler = eLORDATIXYesNo.eLORDATIXYes
                Else
                    meLiteLeveler = eLORDATIXYesNo.eLORDATIXNo
                End If
            End Set
        End Property
        Private meLiteLeveler As eLORDATIXYesNo

        ''' <summary>
        ''' Threshold passed to Globals.FindDefectsPeak when it locates deviation segments.
        ''' </summary>
        Friend WriteOnly Property PeakAmplitude() As Single
            Set(ByVal value As Single)
                mfPeakAmplitude = value
            End Set
        End Property
        Private mfPeakAmplitude As Single

#End Region

#Region "Methods"

        ''' <summary>
        ''' Filters one profile; aiLeaveOutStatusCropped is modified in place when the lite leveler
        ''' is on, so the caller's array carries the added flags.
        ''' </summary>
        Friend Function RunFilter( _
                ByVal aaTraceData As Single(), _
                ByVal aiLeaveOutStatusCropped As Integer()) As ResultsContinuous

            Dim loResult As New ResultsContinuous(meQuarterCarExclusionSelection)

            Try

                ' Output buffer sized to the input so the native routine can write one value per
                ' sample.
                Dim laSegmentData(aaTraceData.Length - 1) As Single

                Dim loEventId As FortranEvent
                ' The first two numeric slots take mfWaveLengthIncrement and mfHalfFilterDistance,
                ' in that order.
                Dim liStatus = ridecon_dlldrv(meLiteLeveler, _
                    mfWaveLengthIncrement, _
                    mfHalfFilterDistance, _
                    QuarterCarExclusionSelection, _
                    aaTraceData.Length, _
                    aaTraceData, _
                    laSegmentData, _
                    loEventId)

                If liStatus = 1 Then

                    'Initialize the uncropped properties
                    loResult.UncroppedStartIndex.SetValue(miUncroppedStartIndex)
                    ' The stop index is the start plus the last input index; with a start of 100
                    ' and 500 samples it is 599.
                    loResult.UncroppedStopIndex.SetValue(miUncroppedStartIndex + aaTraceData.GetUpperBound(0))

                    'Fill in the cropped properties
                    loResult.OutputCropped.SetValues(laSegmentData, LORDATIX.eUnit.eSlopeDimensionless)

                    'Set the last 25% of the data as invalid
                    If meLiteLeveler = eLORDATIXYesNo.eLORDATIXYes Then
                        ' The count marked is CInt(0.25 / mfWaveLengthIncrement), not a share of
                        ' the array: with an increment of 0.01 that is 25, so indices Length-1
                        ' down to Length-25 are set to 1.
                        For liIndex As Integer = aiLeaveOutStatusCropped.Length - 1 To _
                                aiLeaveOutStatusCropped.Length - CInt(0.25 / mfWaveLengthIncrement) Step -1
                            aiLeaveOutStatusCropped(liIndex) = 1
                        Next
                    End If

                    ' Stored after the tail flags so that the result and the defect search both
                    ' see them.
                    loResult.LeaveOutStatusCropped.SetValues(aiLeaveOutStatusCropped)

                    'Find the defects
                    Globals.FindDefectsPeak(laSegmentData, mfPeakAmplitude, True, miUncroppedStartIndex, aiLeaveOutStatusCropped, loResult.DeviationSegments)

                    For Each loDeviationSegment As SegmentStats In loResult.DeviationSegments
                        ' Each segment value is set up with the dimensionless slope unit plus its
                        ' PI and mils units, then switched to the application's unit system.
                        CType(loDeviationSegment.Value, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(LORDATIX.eUnit.eSlopeDimensionless, LORDATIX.eUnit.ePIEnglish, LORDATIX.eUnit.eElevationMils)
                        CType(loDeviationSegment.Value, LORDATIX.Properties.IPropertyNumeric).SetUnitSystem(Application.Options.UseMetric)
                    Next

                    Return loResult

                Else
                    ' On a failed status nothing is returned explicitly, so the caller gets
                    ' Nothing.
                    loEventId.AddEvent()

                End If

            Catch loException As Exception
                Application.EventLog.AddError(loException)

            End Try

        End Function


        ''' <summary>
        ''' Filters a left and right profile pair; the output length follows aiLeaveOutStatusCropped
        ''' rather than the profiles.
        ''' </summary>
        Friend Function RunFilter( _
                ByVal aaLeftProfile As Single(), _
                ByVal aaRightProfile As Single(), _
                ByVal aiLeaveOutStatusCropped As Integer()) As ResultsContinuous

            Dim loResult As New ResultsContinuous(meQuarterCarExclusionSelection)

            Try

                Dim laResultsCropped(aiLeaveOutStatusCropped.Length - 1) As Single

                Dim loEventId As FortranEvent
                ' The sample count comes from the left profile only, so the right profile is
                ' expected to be at least as long.
                Dim liStatus = ridecon2chan_dlldrv(meLiteLeveler, _
                    meQuarterCarExclusionSelection, _
                    aaLeftProfile.Length, _
                    aaLeftProfile, _
                    aaRightProfile, _
                    mfWaveLengthIncrement, _
                    mfHalfFilterDistance, _
                    laResultsCropped, _
                    loEventId)

                If liStatus = 1 Then

                    'Set the last 25% of the data as invalid
                    If meLiteLeveler = eLORDATIXYesNo.eLORDATIXYes Then
                        For liIndex As Integer = aiLeaveOutStatusCropped.Length - 1 To _
                                aiLeaveOutStatusCropped.Length - CInt(0.25 / mfWaveLengthIncrement) Step -1
                            aiLeaveOutStatusCropped(liIndex) = 1
                        Next
                    End If

                    'Initialize the uncropped properties
                    loResult.LeaveOutStatusCropped.SetValues(aiLeaveOutStatusCropped)
                    loResult.UncroppedStartIndex.SetValue(miUncroppedStartIndex)
                    ' Here the stop index derives from the leave-out array, whereas the
                    ' single-profile overload uses the trace length.
                    loResult.UncroppedStopIndex.SetValue(miUncroppedStartIndex + aiLeaveOutStatusCropped.GetUpperBound(0))

                    'Initialize the cropped properties
                    If QuarterCarExclusionSelection = RQIndexType.eRQType.TwoProfileRN Then
                        Globals.FindDefectsPeak(laResultsCropped, mfPeakAmplitude, False, miUncroppedStartIndex, aiLeaveOutStatusCropped, loResult.DeviationSegments)
                        'The values are unitless
                        loResult.OutputCropped.SetValues(laResultsCropped)
                    Else
                        Globals.FindDefectsPeak(laResultsCropped, mfPeakAmplitude, True, miUncroppedStartIndex, aiLeaveOutStatusCropped, loResult.DeviationSegments)
                        loResult.OutputCropped.SetValues(laResultsCropped, LORDATIX.eUnit.eSlopeDimensionless)

                        For Each loDeviationSegment As SegmentStats In loResult.DeviationSegments
                            CType(loDeviationSegment.Value, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(LORDATIX.eUnit.eSlopeDimensionless, LORDATIX.eUnit.ePIEnglish, LORDATIX.eUnit.eElevationMils)
                            CType(loDeviationSegment.Value, LORDATIX.Properties.IPropertyNumeric).SetUnitSystem(Application.Options.UseMetric)
                        Next
                    End If

                    Return loResult

                Else
                    ' As in the single-profile overload, a failed status or a caught exception
                    ' leaves the function returning Nothing.
                    loEventId.AddEvent()

                End If

            Catch loException As Exception
                Application.EventLog.AddError(loException)

            End Try

        End Function

#End Region

    End Class

End Namespace
