' Computes fixed-interval ride quality by handing elevation samples and per-segment sample counts
' to native routines, then writing each result back into the matching SegmentStats entry of a
' ResultsFixed. FilterFixed keeps the run settings (sample interval, filter flag, index and
' optional threshold); these must be set before RunFilter is called, which has one overload for a
' single profile and one for a left/right pair. Both overloads fill in the length, midpoint index,
' value, validity and threshold flag of segments whose start and stop indices are already in
' place. ResultsFixed holds the segment list. IRQIndex is the abstract base for an index: it
' routes Analyze to one of three overridable analyses by interval type, keeps the result
' dictionaries, passes unit-system changes on to everything it holds, saves its properties to XML
' and re-raises ValueChanged when certain properties change.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports Microsoft.Extensions.Logging

Namespace Analyses.RQ

    ''' <summary>
    ''' Holds the settings for one fixed-segment run, which both RunFilter overloads read. Settings
    ''' left unset keep their type defaults, so an unset SampleInterval gives zero lengths.
    ''' </summary>
    Friend NotInheritable Class FilterFixed

#Region " Private Data Members "

        ''' <summary>
        ''' Spacing between elevation samples. It is passed to the native routine and also turns
        ''' sample counts into segment lengths.
        ''' </summary>
        Private mfSampleInterval As Single
        ''' <summary>
        ''' Kept as the yes/no enumeration because that is the form the native routines take; the
        ''' Boolean setter below converts to it.
        ''' </summary>
        Private miUse250Filter As ZaldaTix.Common.eLORDATIXYesNo
        Private miRQIndex As RideQualityIndex

        ''' <summary>
        ''' Both overloads pass this logger to Instrumentation when the native call fails or an
        ''' exception is caught.
        ''' </summary>
        Private ReadOnly _Logger As ILogger(Of FilterFixed) = Instrumentation.LoggerFactory.CreateLogger(Of FilterFixed)

#End Region

#Region " Friend Write-Only Properties "

        Friend WriteOnly Property SampleInterval() As Single
            Set(ByVal value As Single)
                mfSampleInterval = value
            End Set
        End Property

        ''' <summary>
        ''' Maps True and False onto the two enumeration members the native call expects; no other
        ''' value can reach the field through this setter.
        ''' </summary>
        Friend WriteOnly Property Use250Filter() As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    miUse250Filter = ZaldaTix.Common.eLORDATIXYesNo.eLORDATIXYes
                Else
                    miUse250Filter = ZaldaTix.Common.eLORDATIXYesNo.eLORDATIXNo
                End If
            End Set
        End Property

        Friend WriteOnly Property RQIndex() As RideQualityIndex
            Set(ByVal value As RideQualityIndex)
                miRQIndex = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' NaN means no threshold is set, and then ExceedsThreshold is left untouched on every
        ''' segment. It is compared with the index in m/km, the unit the native routine gives.
        ''' </summary>
        Friend Property Threshold As Single = Single.NaN

#Region " Friend Methods "

        ''' <summary>
        ''' Returns True only when the native routine reports success and every segment has been
        ''' written. A native failure or any exception is logged, and the function then ends without
        ''' a Return, which yields the Boolean default of False. Segments are never added or
        ''' removed, so aoResults must already list them with start and stop indices.
        ''' </summary>
        Friend Function RunFilter(ByVal afElevation() As Single, ByVal aoResults As ResultsFixed) As Boolean

            Dim bSucceeded As Boolean
            Dim aiLength() As Integer
            Dim iSegment As Integer
            Dim afSegLength() As Single
            Dim afValue() As Single
            Dim oFortranEvent As New FortranEvent
            ' Checked once so that every segment in the run uses the same decision.
            Dim bHasThreshold As Boolean = Not Single.IsNaN(Threshold)
            ' Read once so that every segment in the run is set to the same unit system.
            Dim bMetric As Boolean = Workspace.Options.UseMetric

            Try

                Dim iNumSeg As Integer

                iNumSeg = aoResults.SegmentStats.Count

                ' With no segments this gives an empty array, the guard below is skipped, and the
                ' native routine is called with a count of zero.
                ReDim aiLength(iNumSeg - 1)

                For Each oSegmentStats As SegmentStats In aoResults.SegmentStats
                    ' Counts the intervals between start and stop, not the samples; the extra
                    ' sample at the end is added below.
                    aiLength(iSegment) = oSegmentStats.StopIndex.GetValue - oSegmentStats.StartIndex.GetValue
                    iSegment += 1
                Next

                If aiLength.Length > 0 Then
                    ' Only the last segment gets its end sample. For segments 0–100 and 100–200,
                    ' the counts are 100 and 101, which cover the 201 samples 0 to 200 with no
                    ' sample counted twice.
                    aiLength(aiLength.Length - 1) += 1
                End If

                ReDim afSegLength(aiLength.Length - 1)
                ReDim afValue(aiLength.Length - 1)

                ' The native routine signals success with 1. It reads aiLength and fills afValue
                ' and afSegLength, which must be sized to the segment count first.
                bSucceeded = ZaldaTix.Common.NativeMethods.rideseg_dlldrv(miUse250Filter,
                                                        miRQIndex,
                                                        afElevation.Length,
                                                        afElevation,
                                                        mfSampleInterval,
                                                        aiLength.Length,
                                                        aiLength,
                                                        afValue,
                                                        afSegLength,
                                                        oFortranEvent) = 1

                If bSucceeded Then

                    Dim piStartIndex As Integer
                    Dim piStopIndex As Integer

                    ' Results are matched to segments by position, so the collection must keep the
                    ' order that was used to build aiLength.
                    For iSegment = 0 To aiLength.Length - 1
                        With aoResults.SegmentStats(iSegment)
                            piStartIndex = .StartIndex.GetValue
                            piStopIndex = .StopIndex.GetValue
                            ' Length comes from the indices, not from afSegLength. For example,
                            ' stop 500 and start 100 with an interval of 0.25 gives 400 × 0.25 =
                            ' 100.
                            .Length.SetValue((piStopIndex - piStartIndex) * mfSampleInterval)
                            .Length.InitializeUnits(LORDATIX.Units.eUnit.Meters, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
                            .Length.SetUnitSystem(bMetric)
                            ' A negative value from the native routine marks the segment as
                            ' invalid; the value itself is still stored below.
                            .Valid = afValue(iSegment) >= 0.0
                            .Value.InitializeUnits(bMetric, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM)
                            .Value.SetValue(afValue(iSegment), LORDATIX.Units.eUnit.MetersPerKM)
                            ' Midpoint by integer division. For start 100 and stop 205, this gives
                            ' 100 + 105 \ 2 = 152.
                            .ValueIndex = piStartIndex + ((piStopIndex - piStartIndex) \ 2)
                            ' Invalid segments, and all segments when no threshold is set, keep
                            ' whatever ExceedsThreshold value they already had.
                            If .Valid Then
                                If bHasThreshold Then
                                    .ExceedsThreshold = afValue(iSegment) >= Threshold
                                End If
                            End If
                        End With
                    Next

                    Return True

                Else
                    ' Logs the native routine's error event. The function then returns False.
                    Instrumentation.AddError(oFortranEvent, _Logger)
                End If

            Catch ex As Exception
                ' Covers failures such as a null elevation array or results object. The exception
                ' is logged and the function returns False.
                Instrumentation.AddException(ex, _Logger)
            End Try

        End Function

        ''' <summary>
        ''' Same flow as the single-profile overload, for a left and right pair. Only the left
        ''' array's length is passed, so the native routine gets one sample count for both channels.
        ''' </summary>
        Friend Function RunFilter(ByVal afLeftElevation() As Single, ByVal afRightElevation() As Single, ByVal aoResults As ResultsFixed) As Boolean

            Dim bSucceeded As Boolean
            Dim aiLength() As Integer
            Dim afSegLength() As Single
            Dim afValue() As Single
            Dim oFortranEvent As New FortranEvent
            Dim bHasThreshold As Boolean = Not Single.IsNaN(Threshold)
            Dim bMetric As Boolean = Workspace.Options.UseMetric

            Try

                Dim iNumSeg As Integer
                Dim iSegment As Integer

                iNumSeg = aoResults.SegmentStats.Count

                ReDim aiLength(iNumSeg - 1)

                For Each oSegmentStats As SegmentStats In aoResults.SegmentStats
                    aiLength(iSegment) = oSegmentStats.StopIndex.GetValue - oSegmentStats.StartIndex.GetValue
                    iSegment += 1
                Next

                ' Adds the shared end sample to the last segment, as in the single-profile
                ' overload.
                If aiLength.Length > 0 Then
                    aiLength(aiLength.Length - 1) += 1
                End If

                ReDim afSegLength(aiLength.Length - 1)
                ReDim afValue(aiLength.Length - 1)

                ' The per-segment values used below are read from afSegLength. afValue is not read
                ' after this call.
                bSucceeded = ZaldaTix.Common.NativeMethods.rideseg2chan_dlldrv(miUse250Filter,
                                                            miRQIndex,
                                                            afLeftElevation.Length,
                                                            afLeftElevation,
                                                            afRightElevation,
                                                            mfSampleInterval,
                                                            aiLength.Length,
                                                            aiLength,
                                                            afSegLength,
                                                            afValue,
                                                            oFortranEvent) = 1

                If bSucceeded Then

                    Dim piStartIndex As Integer
                    Dim piStopIndex As Integer

                    ' For RN the threshold test is reversed, and the value is stored without the
                    ' unit setup that the other indexes get.
                    If miRQIndex = RideQualityIndex.RN Then
                        For iSegment = 0 To aoResults.SegmentStats.Count - 1
                            With aoResults.SegmentStats(iSegment)
                                piStartIndex = .StartIndex.GetValue
                                piStopIndex = .StopIndex.GetValue
                                .Length.SetValue((piStopIndex - piStartIndex) * mfSampleInterval)
                                .Length.InitializeUnits(LORDATIX.Units.eUnit.Meters, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
                                .Length.SetUnitSystem(bMetric)
                                ' A negative result marks the segment as invalid, as in the
                                ' single-profile overload.
                                .Valid = afSegLength(iSegment) >= 0.0
                                .ValueIndex = piStartIndex + ((piStopIndex - piStartIndex) \ 2)
                                .Value.SetValue(afSegLength(iSegment))
                                If .Valid Then
                                    If bHasThreshold Then
                                        ' For RN a segment is flagged when its value is at or
                                        ' below the threshold. With a threshold of 2.5, a value of
                                        ' 2.0 is flagged and 3.0 is not.
                                        .ExceedsThreshold = afSegLength(iSegment) <= Threshold
                                    End If
                                End If
                            End With
                        Next iSegment
                    Else
                        ' All indexes other than RN: the value is stored as a plain number and
                        ' then tagged as m/km, shown in the selected unit system.
                        For iSegment = 0 To aoResults.SegmentStats.Count - 1
                            With aoResults.SegmentStats(iSegment)
                                piStartIndex = .StartIndex.GetValue
                                piStopIndex = .StopIndex.GetValue
                                .Length.SetValue((piStopIndex - piStartIndex) * mfSampleInterval)
                                .Length.InitializeUnits(LORDATIX.Units.eUnit.Meters, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
                                .Length.SetUnitSystem(bMetric)
                                .Valid = afSegLength(iSegment) >= 0.0
                                .Value.SetValue(afSegLength(iSegment))
                                .Value.InitializeUnits(LORDATIX.Units.eUnit.MetersPerKM, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM)
                                .Value.SetUnitSystem(bMetric)
                                .ValueIndex = piStartIndex + ((piStopIndex - piStartIndex) \ 2)
                                If .Valid Then
                                    If bHasThreshold Then
                                        ' Here a segment is flagged when its value is at or above
                                        ' the threshold. With a threshold of 2.5, a value of 3.0
                                        ' is flagged and 2.0 is not.
                                        .ExceedsThreshold = afSegLength(iSegment) >= Threshold
                                    End If
                                End If
                            End With
                        Next iSegment
                    End If

                    Return True

                Else
                    ' Logs the native routine's error event. The function then returns False.
                    Instrumentation.AddError(oFortranEvent, _Logger)
                End If

            Catch ex As Exception
                Instrumentation.AddException(ex, _Logger)
            End Try

        End Function

#End Region

    End Class

End Namespace

Namespace Analyses.RQ

    ''' <summary>
    ''' Holds the segments of one fixed-interval result. Callers fill in segment bounds, and
    ''' FilterFixed writes the computed fields.
    ''' </summary>
    Public NotInheritable Class ResultsFixed : Inherits TGClass

#Region " Public Properties "

        ''' <summary>
        ''' Read-only, so each instance keeps the same list for its lifetime; callers add segments
        ''' to it rather than replace it.
        ''' </summary>
        Public ReadOnly Property SegmentStats As IList(Of SegmentStats) = New Collection(Of SegmentStats)

#End Region

#Region " Friend Constructor "

        ''' <summary>
        ''' Friend, so instances can only be created inside this assembly.
        ''' </summary>
        Friend Sub New()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Passes the unit system on to each segment so that lengths and values are shown in the
        ''' chosen units.
        ''' </summary>
        Public Overrides Sub SetUnitSystem(abMetric As Boolean)
            For Each oSegmentStats As SegmentStats In SegmentStats
                oSegmentStats.SetUnitSystem(abMetric)
            Next
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Base for a single index. Derived classes supply the three analyses and XML reading, and this
    ''' class provides dispatch, property access, result storage, unit changes and saving.
    ''' </summary>
    Public MustInherit Class IRQIndex

#Region " Events "

        Friend Event ValueChanged()

#End Region

#Region " Private Data Members "

        Private mbRequiresLeftRight As Boolean
        ''' <summary>
        ''' Declared WithEvents so that moProperties_ValueChanged receives the collection's change
        ''' notifications.
        ''' </summary>
        Private WithEvents moProperties As LORDATIX.Properties.PropertyCollection
        Private moFiles As LORDATIX.Profiles.DataFileCollection

#End Region

#Region " Private Properties "

        ''' <summary>
        ''' Looks up a property by its eProperty ID. The typed getters below depend on this lookup.
        ''' </summary>
        Private ReadOnly Property Item(ByVal aiID As eProperty) As LORDATIX.Properties.IProperty
            Get
                Return moProperties.Item(aiID)
            End Get
        End Property

#End Region

#Region " Protected Properties "

        Protected ReadOnly Property Properties() As LORDATIX.Properties.PropertyCollection
            Get
                Return moProperties
            End Get
        End Property

        Protected Property Files() As LORDATIX.Profiles.DataFileCollection
            Get
                Return moFiles
            End Get
            Private Set(ByVal value As LORDATIX.Profiles.DataFileCollection)
                moFiles = value
            End Set
        End Property

#End Region

#Region " Public Properties "

        Public Property RequiresLeftRight() As Boolean
            Get
                Return mbRequiresLeftRight
            End Get
            Protected Friend Set(ByVal value As Boolean)
                mbRequiresLeftRight = value
            End Set
        End Property

        ''' <summary>
        ''' Casts the stored property to TGSingle. If the entry is of another type, the cast throws.
        ''' </summary>
        Public ReadOnly Property ContinuousSegmentLength() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.ContinuousSegmentLength), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property ContinuousThreshold() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.ContinuousThreshold), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property FixedSegmentLength() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.FixedSegmentLength), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property FixedThreshold() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.FixedThreshold), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        ''' <summary>
        ''' Plain flag; nothing in this class reads it.
        ''' </summary>
        Public Property ExcludeLeaveOuts As Boolean

        ''' <summary>
        ''' Keyed by string. SetUnitSystem updates every value in this and in each dictionary below.
        ''' </summary>
        Public ReadOnly Property ResultsContinuous As IDictionary(Of String, ResultsContinuous) = New Dictionary(Of String, ResultsContinuous)

        ''' <summary>
        ''' Three numbered pairs of fixed and full result dictionaries, all keyed by string.
        ''' </summary>
        Public ReadOnly Property ResultsFixed1 As IDictionary(Of String, ResultsFixed) = New Dictionary(Of String, ResultsFixed)
        Public ReadOnly Property ResultsFull1 As IDictionary(Of String, ResultsFull) = New Dictionary(Of String, ResultsFull)

        Public ReadOnly Property ResultsFixed2 As IDictionary(Of String, ResultsFixed) = New Dictionary(Of String, ResultsFixed)
        Public ReadOnly Property ResultsFull2 As IDictionary(Of String, ResultsFull) = New Dictionary(Of String, ResultsFull)

        Public ReadOnly Property ResultsFixed3 As IDictionary(Of String, ResultsFixed) = New Dictionary(Of String, ResultsFixed)
        Public ReadOnly Property ResultsFull3 As IDictionary(Of String, ResultsFull) = New Dictionary(Of String, ResultsFull)
#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Chooses the analysis by interval type and returns its result.
        ''' </summary>
        Friend Function Analyze(aoSelections As SelectedProfileCollection, aiIntervalType As RQIntervalType.eRQIntervalType) As Boolean

            Select Case aiIntervalType

                Case RQIntervalType.eRQIntervalType.Continuous
                    Return AnalyzeContinuous(aoSelections)

                Case RQIntervalType.eRQIntervalType.Fixed
                    Return AnalyzeFixed(aoSelections)

                Case RQIntervalType.eRQIntervalType.Full
                    Return AnalyzeNormal(aoSelections)

                Case Else
                    ' Returning Nothing from a Boolean function yields False, so an unknown
                    ' interval type reads as a failed analysis.
                    Return Nothing

            End Select

        End Function

#End Region

#Region " Protected Methods "

        Protected MustOverride Function AnalyzeNormal(aoSelections As SelectedProfileCollection) As Boolean
        Protected MustOverride Function AnalyzeFixed(ByVal aoSelections As SelectedProfileCollection) As Boolean
        Protected MustOverride Function AnalyzeContinuous(aoSelections As SelectedProfileCollection) As Boolean

        ''' <summary>
        ''' True when the test value is not below the threshold. For a threshold of 2.5, a value of
        ''' 2.5 gives True and 2.4 gives False. Because every comparison with NaN is false, a NaN on
        ''' either side also gives True.
        ''' </summary>
        Protected Overridable Function ExceedsThreshold(afThreshold As Single, afTestValue As Single) As Boolean
            Return Not (afTestValue < afThreshold)
        End Function

#End Region

#Region " Public Constructor "

        ''' <summary>
        ''' Creates an empty property collection and stores the file collection through the private
        ''' setter, so derived classes can read Files but not replace it.
        ''' </summary>
        Protected Sub New(ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
            moProperties = New LORDATIX.Properties.PropertyCollection
            Files = aoFiles
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Re-raises ValueChanged only for the four length and threshold IDs; changes to any other
        ''' property ID are ignored.
        ''' </summary>
        Private Sub moProperties_ValueChanged(ByVal aiID As Integer) Handles moProperties.ValueChanged
            Select Case aiID
                Case eProperty.ContinuousSegmentLength, eProperty.FixedSegmentLength, eProperty.ContinuousThreshold, eProperty.FixedThreshold
                    RaiseEvent ValueChanged()
            End Select
        End Sub

#End Region

#Region " Protected Enumeration "

        ''' <summary>
        ''' Property IDs used as keys in the collection; the change handler compares incoming IDs
        ''' with these values.
        ''' </summary>
        Protected Friend Enum eProperty
            None = 0
            ContinuousThreshold = 1
            ContinuousSegmentLength = 2
            FixedThreshold = 8
            FixedSegmentLength = 9
        End Enum

#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Writes the properties under the RQIndex child whose Key attribute equals this index's
        ''' enumeration value, joined into the XPath as a number. If no such child exists,
        ''' SelectSingleNode returns Nothing, and that is what gets passed to the writer.
        ''' </summary>
        Friend Sub Save(ByVal aoParentNode As Xml.XmlNode, ByVal aiType As RideQualityIndex)
            LORDATIX.Properties.XMLWriter.Write(moProperties, aoParentNode.SelectSingleNode("RQIndex[@Key=" & aiType & "]"))
        End Sub

        ''' <summary>
        ''' Updates the properties first, then every full, fixed and continuous result, so that
        ''' everything held here is shown in the same unit system.
        ''' </summary>
        Friend Sub SetUnitSystem(ByVal abMetric As Boolean)
            moProperties.SetUnitSystem(abMetric)

            For Each oResults As RQ.ResultsFull In ResultsFull1.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsFull In ResultsFull2.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsFull In ResultsFull3.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsFixed In ResultsFixed1.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsFixed In ResultsFixed2.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsFixed In ResultsFixed3.Values
                oResults.SetUnitSystem(abMetric)
            Next

            For Each oResults As RQ.ResultsContinuous In ResultsContinuous.Values
                oResults.SetUnitSystem(abMetric)
            Next
        End Sub

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Unlike FilterFixed, this sets the flag on every segment, invalid ones included, and
        ''' overwrites any earlier value. The test goes through the overridable ExceedsThreshold.
        ''' </summary>
        Protected Sub CheckThreshold(ByVal aoResults As IEnumerable(Of SegmentStats), ByVal afThreshold As Single)

            For Each loSegStats As SegmentStats In aoResults
                loSegStats.ExceedsThreshold = ExceedsThreshold(afThreshold, loSegStats.Value.GetValue)
            Next

        End Sub

#End Region

#Region " Protected Abstract Methods "

        ''' <summary>
        ''' Derived classes load their own settings from the parent XML node.
        ''' </summary>
        Protected Friend MustOverride Sub Read(ByVal aoParentNode As Xml.XPath.IXPathNavigable)

#End Region

    End Class

End Namespace
