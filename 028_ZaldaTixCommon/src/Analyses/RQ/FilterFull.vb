' Computes a single ride quality index over a whole profile, or over a left and right pair, with
' native routines and wraps it in a ResultsFull. The setup properties are write-only and must be
' set before RunFilter is called. The quarter-car type picks both the native calculation and
' whether the statistic is stored. A status of 1 returns the result. Any other status records the
' native event and a caught exception is logged, and in those cases the function returns Nothing.
Imports System.Runtime.InteropServices

Namespace Analyses.RQ

    ''' <summary>
    ''' Filters RQ Index values for a specified range.
    ''' </summary>
    Friend NotInheritable Class FilterFull

        #Region "Declarations"

#Region "Declarations"

        ''' <summary>
        ''' One-profile native routine that writes the index to rrq and the event to rbandeventid;
        ''' ialeaveoutstatus marks the samples to leave out.
        ''' </summary>
        Private Declare Function ride_dlldrv Lib "TGF_PV3.dll" ( _
            <[In]()> ByVal ieliteleveloffsetadjust As eLORDATIXYesNo, _
            <[In]()> ByVal ieuncleveloffsetadj As eLORDATIXYesNo, _
            <[In]()> ByVal ieqttype As RQIndexType.eRQType, _
            <[In]()> ByVal iensampledatasize As Integer, _
            <[In]()> ByVal rasampledata As Single(), _
            <[In]()> ByVal ialeaveoutstatus As Integer(), _
            <[In]()> ByVal uncsf As Single, _
            <Out()> ByRef rrq As Single, _
            <Out()> ByRef rbandeventid As FortranEvent) As Integer

        ''' <summary>
        ''' Two-profile variant taking rasampledata and rasampledata2 under the one declared size.
        ''' </summary>
        Private Declare Function ride2chan_dlldrv Lib "TGF_PV3.dll" ( _
            <[In]()> ByVal ieliteleveloffsetadjust As eLORDATIXYesNo, _
            <[In]()> ByVal ieuncleveloffsetadj As eLORDATIXYesNo, _
            <[In]()> ByVal ieqttype As RQIndexType.eRQType, _
            <[In]()> ByVal iensampledatasize As Integer, _
            <[In]()> ByVal rasampledata As Single(), _
            <[In]()> ByVal rasampledata2 As Single(), _
            <[In]()> ByVal ialeaveoutstatus As Integer(), _
            <[In]()> ByVal uncsf As Single, _
            <Out()> ByRef rrq As Single, _
            <Out()> ByRef rbandeventid As FortranEvent) As Integer

#End Region

#End Region

        #Region "Constructors"

        Public Sub New()

            MyBase.New()

        End Sub

        #End Region

#Region "Setup"

        ''' <summary>
        ''' Forwarded to the native routines in the uncsf slot.
        ''' </summary>
        Friend WriteOnly Property PeakAmplitude() As Single
            Set(ByVal value As Single)
                mfPeakAmplitude = value
            End Set
        End Property
        Private mfPeakAmplitude As Single

        Friend WriteOnly Property QuarterCarExclusionSelection() As RQIndexType.eRQType
            Set(ByVal value As RQIndexType.eRQType)
                meQuarterCarExclusionSelection = value
            End Set
        End Property
        Private meQuarterCarExclusionSelection As RQIndexType.eRQType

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
        ''' Sent as ieuncleveloffsetadj, the second yes/no flag of the native call.
        ''' </summary>
        Friend WriteOnly Property UseAdjustment() As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    meAdjustment = eLORDATIXYesNo.eLORDATIXYes
                Else
                    meAdjustment = eLORDATIXYesNo.eLORDATIXNo
                End If
            End Set
        End Property
        Private meAdjustment As eLORDATIXYesNo

#End Region

#Region "Methods"

        ''' <summary>
        ''' Single-profile index; the leave-out array must line up with aaTraceData, since only the
        ''' trace length is passed.
        ''' </summary>
        Friend Function RunFilter( _
            ByVal aaTraceData As Single(), _
            ByVal aiLeaveOutStatus As Integer()) As ResultsFull

            Dim loResults As New ResultsFull(meQuarterCarExclusionSelection)

            Try

                Dim lfIndex As Single
                Dim loEventId As FortranEvent
                Dim liStatus = ride_dlldrv(meLiteLeveler, _
                    meAdjustment, _
                    meQuarterCarExclusionSelection, _
                    aaTraceData.Length, _
                    aaTraceData, _
                    aiLeaveOutStatus, _
                    mfPeakAmplitude, _
                    lfIndex, _
                    loEventId)

                If liStatus = 1 Then

                    'Fill in the index
                    If meQuarterCarExclusionSelection = RQIndexType.eRQType.IRI Then
                        loResults.Statistic.SetValue(lfIndex, LORDATIX.eUnit.eSlopeDimensionless)
                    End If

                    Return loResults

                Else
                    loEventId.AddEvent()

                End If

            Catch loException As Exception
                Application.EventLog.AddError(loException)

            End Try

        End Function


        ''' <summary>
        ''' Two-profile index; the sample count comes from aaLeftProfile.
        ''' </summary>
        Friend Function RunFilter( _
            ByVal aaLeftProfile As Single(), _
            ByVal aaRightProfile As Single(), _
            ByVal aiLeaveOutStatus As Integer()) As ResultsFull

            Dim loResults As New ResultsFull(meQuarterCarExclusionSelection)

            Try

                Dim lfIndex As Single
                Dim loEventId As FortranEvent
                Dim liStatus = ride2chan_dlldrv(meLiteLeveler, _
                    meAdjustment, _
                    meQuarterCarExclusionSelection, _
                    aaLeftProfile.Length, _
                    aaLeftProfile, _
                    aaRightProfile, _
                    aiLeaveOutStatus, _
                    mfPeakAmplitude, _
                    lfIndex, _
                    loEventId)

                If liStatus = 1 Then
                    ' MRI and HRI are stored as dimensionless slope and TwoProfileRN without a
                    ' unit, while any other type leaves the statistic unset and still returns the
                    ' result.
                    If meQuarterCarExclusionSelection = RQIndexType.eRQType.MRI Then
                        loResults.Statistic.SetValue(lfIndex, LORDATIX.eUnit.eSlopeDimensionless)
                    ElseIf meQuarterCarExclusionSelection = RQIndexType.eRQType.HRI Then
                        loResults.Statistic.SetValue(lfIndex, LORDATIX.eUnit.eSlopeDimensionless)
                    ElseIf meQuarterCarExclusionSelection = RQIndexType.eRQType.TwoProfileRN Then
                        loResults.Statistic.SetValue(lfIndex)
                    End If
                    Return loResults

                Else
                    ' A failed status or a caught exception falls through to the end, so the
                    ' caller gets Nothing.
                    loEventId.AddEvent()

                End If

            Catch loException As Exception
                Application.EventLog.AddError(loException)

            End Try

        End Function

#End Region

    End Class

End Namespace
