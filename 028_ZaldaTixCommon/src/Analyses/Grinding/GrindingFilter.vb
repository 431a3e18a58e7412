' Converts grinding settings into fixed-layout structures and calls three routines in the native
' TGF_PV3.dll. Each routine fills a per-point eGrindStatus array from a height profile. Callers
' first set the write-only properties, above all Grinder and, for the simulation,
' GrindingLocations, because every public method reads them without a null check.
' GrindingSimulation sends the enabled locations as grinding regions and then sets each location's
' DeepGrindingWarning from the returned status. The two MustGrind overloads send fixed
' region-finding settings with one or two height channels. Each public method returns True only
' when the native call returns 1; any other result is logged through the native event, and an
' exception inside the Try is logged to the event log, and the method then returns False.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports ZaldaTix.Common.Analyses.Grinding
Imports LORDATIX
Imports LORDATIX.Properties

Namespace Analyses.Grinding

    Friend NotInheritable Class GrindingFilter
#Region " Private Properties "

        ''' <summary>
        ''' Supplies the GrinderSetup values for every native call, so it must be set before any
        ''' public method runs.
        ''' </summary>
        Private moGrinder As Grinder
        ''' <summary>
        ''' Passed as the first Single argument of each native call: as longitudinalRes for the
        ''' simulation and as tarGridInt for both MustGrind routines.
        ''' </summary>
        Private mlMaxChange As Single
        ''' <summary>
        ''' Stored as the yes/no enum because MustGrindSettings.DoDeepGrind marshals as that enum,
        ''' not as a Boolean.
        ''' </summary>
        Private meDeepGrindingFilter As eLORDATIXYesNo
        Private mlDeepGrindingAllowance As Single
        Private mlImprovementThreshold As Single
        Private meRQType As ZaldaTix.Common.Analyses.RQ.RQIndexType.eRQType
        ''' <summary>
        ''' Used only by GrindingSimulation, both to build the regions and to write the warnings
        ''' back.
        ''' </summary>
        Private moGrindingLocations As GrindingLocationCollection

#End Region

#Region " CLR Declarations "

        ''' <summary>
        ''' Returns 1 on success. smalldold receives one status per point, and simulationStatus
        ''' carries the event that is logged on failure.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("TGF_PV3.dll",
            EntryPoint:="grindsimu_dlldrv",
            ExactSpelling:=True,
            CharSet:=System.Runtime.InteropServices.CharSet.Ansi,
            SetLastError:=True)>
        Private Shared Function grindsimu_dlldrv(
                 <[In]>
                 ByVal longitudinalRes As Single,
                 <[In]>
                 ByVal nGrindRegions As Integer,
                 <[In]>
                 ByVal nPoints As Integer,
                 <[In]>
                 ByRef grinderSetup As GrinderSetup,
                 <[In]>
                 grindRegionWorks As GrindingMethod(),
                 <[In]>
                 heightArr As Single(),
                 <Out>
                 smalldold As eGrindStatus(),
                 <Out>
                 ByRef simulationStatus As Common.FortranEvent) As Integer
        End Function

        ''' <summary>
        ''' Unlike the simulation, heightArr is marked both In and Out, so the native routine may
        ''' hand back changed heights in the caller's array.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("TGF_PV3.dll",
            EntryPoint:="mustgrind_dlldrv",
            ExactSpelling:=True,
            CharSet:=System.Runtime.InteropServices.CharSet.Ansi,
            SetLastError:=True)>
        Private Shared Function mustgrind_dlldrv(
                 <[In]>
                 ByVal nPoints As Integer,
                 <[In]>
                 ByVal tarGridInt As Single,
                 <[In]>
                 ByRef grindingSettings As MustGrindSettings,
                 <[In]>
                 ByRef grinderSettings As GrinderSetup,
                 <[In]>
                 <Out>
                 heightArr As Single(),
                 <Out>
                 smalldold As eGrindStatus(),
                 <Out>
                 ByRef simulationStatus As Common.FortranEvent) As Integer
        End Function

        ''' <summary>
        ''' Same contract as mustgrind_dlldrv with a second height channel. Both height arrays share
        ''' the single nPoints count, so they must be the same length.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("TGF_PV3.dll",
            EntryPoint:="mustgrind_2chan_dlldrv",
            ExactSpelling:=True,
            CharSet:=System.Runtime.InteropServices.CharSet.Ansi,
            SetLastError:=True)>
        Private Shared Function mustgrind_2chan_dlldrv(
                 <[In]>
                 ByVal nPoints As Integer,
                 <[In]>
                 ByVal tarGridInt As Single,
                 <[In]>
                 ByRef grindingSettings As MustGrindSettings,
                 <[In]>
                 ByRef grinderSettings As GrinderSetup,
                 <[In]>
                 <Out>
                 heightArr As Single(),
                 <[In]>
                 <Out>
                 heightArr2 As Single(),
                 <Out>
                 smalldold As eGrindStatus(),
                 <Out>
                 ByRef simulationStatus As Common.FortranEvent) As Integer
        End Function

#End Region

#Region " CLR Structures " ' note that these sequences must equal declaration sequences in 5.101.4200 header

        ''' <summary>
        ''' Field order and types are the native layout. VB structures default to sequential layout,
        ''' so reordering, adding or retyping a field shifts every later value the native code
        ''' reads.
        ''' </summary>
        Private Structure GrinderSetup
            Dim Wheelbase As Single
            Dim HeadPosition As Single
            Dim TandemSpread As Single
            Dim ShortWavelengthCutoff As Single
            Dim MaxGrindingDepth As Single
        End Structure
        ''' <summary>
        ''' Describes one grinding region. Both arrays marshal inline as exactly 10 elements, and a
        ''' shorter array makes marshalling fail, so callers allocate all 10 even when nPhases is 1
        ''' or 2.
        ''' </summary>
        Private Structure GrindingMethod
            Dim nPhases As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10, ArraySubType:=UnmanagedType.I4)> Dim PhaseDirection As GrindingDirection.eGrindingDirection()
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10, ArraySubType:=UnmanagedType.R4)> Dim PhaseHeight As Single()
            Dim StartNDX As Integer
            Dim EndNDX As Integer
        End Structure

        ''' <summary>
        ''' DoGrind marshals inline as exactly 3 enum values, so it must be allocated to 3 elements
        ''' before the call.
        ''' </summary>
        Private Structure MustGrindSettings
            Dim RQType As ZaldaTix.Common.Analyses.RQ.RQIndexType.eRQType
            Dim DoDeepGrind As eLORDATIXYesNo
            Dim ImprovementThreshold As Single
            Dim DeepGrindThresholdChange As Single
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3, ArraySubType:=UnmanagedType.I4)> Dim DoGrind As eLORDATIXYesNo()
            Dim MinSizeGrindRegion As Single
            Dim ReductionFromGrindThreshold As Single
            Dim MaximumGrindingLength As Single
        End Structure

#End Region

#Region " Friend Properties "

        Friend WriteOnly Property MaxChange() As Single
            Set(ByVal value As Single)
                mlMaxChange = value
            End Set
        End Property

        ''' <summary>
        ''' Maps True to Yes and False to No for the native deep-grind switch.
        ''' </summary>
        Friend WriteOnly Property DeepGrindingFilter() As Boolean
            Set(ByVal value As Boolean)
                meDeepGrindingFilter = If(value, eLORDATIXYesNo.eLORDATIXYes, eLORDATIXYesNo.eLORDATIXNo)
            End Set
        End Property

        Friend WriteOnly Property DeepGrindingAllowance() As Single
            Set(ByVal value As Single)
                mlDeepGrindingAllowance = value
            End Set
        End Property

        Friend WriteOnly Property ImprovementThreshold() As Single
            Set(ByVal value As Single)
                mlImprovementThreshold = value
            End Set
        End Property

        Friend WriteOnly Property NetworkRockingRQType() As ZaldaTix.Common.Analyses.RQ.RQIndexType.eRQType
            Set(ByVal value As ZaldaTix.Common.Analyses.RQ.RQIndexType.eRQType)
                meRQType = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other settings this one is readable, since GrindingSimulation both reads it
        ''' and updates the locations it holds.
        ''' </summary>
        Friend Property GrindingLocations() As GrindingLocationCollection
            Get
                Return moGrindingLocations
            End Get
            Set(ByVal value As GrindingLocationCollection)
                moGrindingLocations = value
            End Set
        End Property

        Friend WriteOnly Property Grinder() As Grinder
            Set(ByVal value As Grinder)
                moGrinder = value
            End Set
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Builds the grinder setup and one region per enabled location, then calls
        ''' grindsimu_dlldrv. On success it flags every location whose index range holds an
        ''' OverLimit status. The native call fills aeGrindStatus, and alHeights alone supplies the
        ''' point count, so the caller must size aeGrindStatus to match.
        ''' </summary>
        Public Function GrindingSimulation(ByVal aeGrindStatus() As eGrindStatus,
                                           ByVal alHeights() As Single) As Boolean
            Dim oViolations As New List(Of GrindingMethod)
            Dim uGrinderSetup As GrinderSetup
            ' Every value except HeadPosition is read in an explicit unit. MaxGrindingDepth uses
            ' the alternate length unit, the same unit as the phase heights below.
            With uGrinderSetup
                .HeadPosition = moGrinder.HeadPosition.GetValue
                .MaxGrindingDepth = moGrinder.MaxGrindingDepth.GetValue(LORDATIX.eUnit.AlternateLength)
                .ShortWavelengthCutoff = moGrinder.ShortWavelengthCutoff.GetValue(LORDATIX.eUnit.Length)
                .TandemSpread = moGrinder.TandemSpread.GetValue(LORDATIX.eUnit.Length)
                .Wheelbase = moGrinder.Wheelbase.GetValue(LORDATIX.eUnit.Length)
            End With
            Dim oLocation As GrindingLocation
            Dim uViolation As GrindingMethod
            ' This loop and the setup above run outside the Try, so a null Grinder or
            ' GrindingLocations throws to the caller instead of being logged.
            For Each oLocation In GrindingLocations
                ' Disabled locations are not sent, so the region array can be shorter than
                ' GrindingLocations. Warnings are still written for every location after the call.
                If oLocation.Enabled.GetValue = True Then
                    uViolation = New GrindingMethod
                    uViolation.StartNDX = oLocation.StartIndex.GetValue
                    uViolation.EndNDX = oLocation.StopIndex.GetValue
                    ' Both arrays get all 10 slots required by the inline marshalling, and the
                    ' unused slots stay zero.
                    uViolation.PhaseDirection = New GrindingDirection.eGrindingDirection(9) {}
                    uViolation.PhaseHeight = New Single(9) {}
                    ' Each combined direction becomes one or two single-direction phases; for
                    ' example, ForwardReverse gives nPhases 2 with Forward then Reverse. A value
                    ' that matches no case leaves nPhases at 0, so the region is sent with no
                    ' phases.
                    Select Case oLocation.Direction.GetValue
                        Case GrindingDirection.eGrindingDirection.Forward
                            uViolation.nPhases = 1
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Forward
                        Case GrindingDirection.eGrindingDirection.ForwardForward
                            uViolation.nPhases = 2
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Forward
                            uViolation.PhaseDirection(1) = GrindingDirection.eGrindingDirection.Forward
                        Case GrindingDirection.eGrindingDirection.ForwardReverse
                            uViolation.nPhases = 2
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Forward
                            uViolation.PhaseDirection(1) = GrindingDirection.eGrindingDirection.Reverse
                        Case GrindingDirection.eGrindingDirection.Reverse
                            uViolation.nPhases = 1
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Reverse
                        Case GrindingDirection.eGrindingDirection.ReverseForward
                            uViolation.nPhases = 2
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Reverse
                            uViolation.PhaseDirection(1) = GrindingDirection.eGrindingDirection.Forward
                        Case GrindingDirection.eGrindingDirection.ReverseReverse
                            uViolation.nPhases = 2
                            uViolation.PhaseDirection(0) = GrindingDirection.eGrindingDirection.Reverse
                            uViolation.PhaseDirection(1) = GrindingDirection.eGrindingDirection.Reverse
                    End Select
                    ' Every phase grinds at the same head height, converted to the alternate
                    ' length unit.
                    For iCropper As Integer = 0 To uViolation.nPhases - 1
                        uViolation.PhaseHeight(iCropper) = oLocation.HeadHeight.GetValue(LORDATIX.eUnit.AlternateLength)
                    Next
                    oViolations.Add(uViolation)
                End If
            Next
            ' With no enabled locations this allocates a zero-length array (upper bound -1), and
            ' the native call receives 0 regions.
            Dim ouViolations As GrindingMethod() = New GrindingMethod(oViolations.Count - 1) {}
            oViolations.CopyTo(ouViolations)
            Try
                Dim oEvent As Common.FortranEvent
                ' The region count and the point count are both taken from array lengths, so they
                ' always agree with the arrays passed.
                If grindsimu_dlldrv(CSng(mlMaxChange),
                                   ouViolations.Length,
                                   alHeights.Length,
                                   uGrinderSetup,
                                   ouViolations,
                                   alHeights,
                                   aeGrindStatus,
                                   oEvent) = 1 Then
                    For Each oLocation In GrindingLocations
                        ' A reversed range is set to False explicitly because Array.IndexOf throws
                        ' on a negative count.
                        If oLocation.StopIndex.GetValue < oLocation.StartIndex.GetValue Then
                            oLocation.DeepGrindingWarning.SetValue(False)
                        Else
                            ' Searches only this location's inclusive range. StartIndex 10 and
                            ' StopIndex 14 give a count of 1 + 14 - 10 = 5, covering points 10 to
                            ' 14. A range reaching past the status array throws, and the Catch
                            ' logs it.
                            oLocation.DeepGrindingWarning.SetValue(Array.IndexOf(aeGrindStatus, eGrindStatus.OverLimit, oLocation.StartIndex.GetValue, 1 + oLocation.StopIndex.GetValue - oLocation.StartIndex.GetValue) <> -1)
                        End If
                    Next
                    Return True
                Else
                    ' On a result other than 1 the native event is recorded, and control falls to
                    ' the end, where the function returns its default False.
                    oEvent.AddEvent()
                End If
            Catch ex As Exception
                ' Exceptions from the native call or from the warning pass are logged, not
                ' rethrown, and the method returns False.
                Application.EventLog.AddError(ex)
            End Try
        End Function

        ''' <summary>
        ''' Runs the single-channel must-grind routine with fixed region settings and the stored
        ''' thresholds; it uses no grinding locations. aeGrindStatus receives one status per height
        ''' point, and the native routine may change alHeights in place.
        ''' </summary>
        Public Function MustGrind(ByVal aeGrindStatus() As eGrindStatus,
                                  ByVal alHeights() As Single) As Boolean
            Dim uMustGrindSettings As MustGrindSettings
            ' DoGrind needs exactly 3 elements for its inline marshalling, and all three are then
            ' set to Yes.
            ReDim uMustGrindSettings.DoGrind(2)
            uMustGrindSettings.DoDeepGrind = meDeepGrindingFilter
            uMustGrindSettings.DeepGrindThresholdChange = mlDeepGrindingAllowance
            uMustGrindSettings.DoGrind(0) = eLORDATIXYesNo.eLORDATIXYes
            uMustGrindSettings.DoGrind(1) = eLORDATIXYesNo.eLORDATIXYes
            uMustGrindSettings.DoGrind(2) = eLORDATIXYesNo.eLORDATIXYes
            ' These three values are fixed here and cannot be set through the class's properties.
            ' The two-channel overload repeats them, so both must be kept in step.
            uMustGrindSettings.MinSizeGrindRegion = 0.002F
            uMustGrindSettings.MaximumGrindingLength = 3.048F
            uMustGrindSettings.ReductionFromGrindThreshold = 1.524F
            uMustGrindSettings.ImprovementThreshold = mlImprovementThreshold
            uMustGrindSettings.RQType = meRQType
            Dim uGrinderSetup As GrinderSetup
            With uGrinderSetup
                .HeadPosition = moGrinder.HeadPosition.GetValue
                .MaxGrindingDepth = moGrinder.MaxGrindingDepth.GetValue(LORDATIX.eUnit.AlternateLength)
                .ShortWavelengthCutoff = moGrinder.ShortWavelengthCutoff.GetValue(LORDATIX.eUnit.Length)
                .TandemSpread = moGrinder.TandemSpread.GetValue(LORDATIX.eUnit.Length)
                .Wheelbase = moGrinder.Wheelbase.GetValue(LORDATIX.eUnit.Length)
            End With
            Try
                Dim oEvent As Common.FortranEvent
                ' The point count comes from alHeights only, and mlMaxChange goes in as
                ' tarGridInt.
                If mustgrind_dlldrv(alHeights.Length,
                                  mlMaxChange,
                                  uMustGrindSettings,
                                  uGrinderSetup,
                                  alHeights,
                                  aeGrindStatus,
                                  oEvent) = 1 Then
                    Return True
                Else
                    ' A result other than 1 records the native event and falls through to the
                    ' default False return.
                    oEvent.AddEvent()
                End If
            Catch ex As Exception
                Application.EventLog.AddError(ex)
            End Try
        End Function

        ''' <summary>
        ''' Two-channel version of MustGrind with identical settings and grinder setup. Both height
        ''' arrays go to mustgrind_2chan_dlldrv and may be changed in place. alHeights2 must be as
        ''' long as alHeights, whose length is the only point count passed.
        ''' </summary>
        Public Function MustGrind(ByVal aeGrindStatus() As eGrindStatus,
                                  ByVal alHeights() As Single,
                                  ByVal alHeights2() As Single) As Boolean
            Dim uMustGrindSettings As MustGrindSettings
            ReDim uMustGrindSettings.DoGrind(2)

            uMustGrindSettings.DoDeepGrind = meDeepGrindingFilter
            uMustGrindSettings.DeepGrindThresholdChange = mlDeepGrindingAllowance
            uMustGrindSettings.DoGrind(0) = eLORDATIXYesNo.eLORDATIXYes
            uMustGrindSettings.DoGrind(1) = eLORDATIXYesNo.eLORDATIXYes
            uMustGrindSettings.DoGrind(2) = eLORDATIXYesNo.eLORDATIXYes
            uMustGrindSettings.MinSizeGrindRegion = 0.002F
            uMustGrindSettings.MaximumGrindingLength = 3.048F
            uMustGrindSettings.ReductionFromGrindThreshold = 1.524F
            uMustGrindSettings.ImprovementThreshold = mlImprovementThreshold
            uMustGrindSettings.RQType = meRQType

            Dim uGrinderSetup As GrinderSetup
            With uGrinderSetup
                .HeadPosition = moGrinder.HeadPosition.GetValue
                .MaxGrindingDepth = moGrinder.MaxGrindingDepth.GetValue(LORDATIX.eUnit.AlternateLength)
                .ShortWavelengthCutoff = moGrinder.ShortWavelengthCutoff.GetValue(LORDATIX.eUnit.Length)
                .TandemSpread = moGrinder.TandemSpread.GetValue(LORDATIX.eUnit.Length)
                .Wheelbase = moGrinder.Wheelbase.GetValue(LORDATIX.eUnit.Length)
            End With
            Try
                Dim oEvent As Common.FortranEvent
                ' Returns 1 on success; otherwise the event is recorded below and the method
                ' returns False.
                If mustgrind_2chan_dlldrv(
                         alHeights.Length,
                         mlMaxChange,
                         uMustGrindSettings,
                         uGrinderSetup,
                         alHeights,
                         alHeights2,
                         aeGrindStatus,
                         oEvent) = 1 Then
                    Return True
                Else
                    oEvent.AddEvent()
                End If
            Catch ex As Exception
                Application.EventLog.AddError(ex)
            End Try
        End Function

#End Region

    End Class
End Namespace
