' Runs a native cross-correlation between a basis profile and a comparison profile and exposes the
' results. The option properties write straight into one native info structure, which RunFilter
' passes to ccfunc_pv4 and which also carries outputs back, such as MaxCorrelationIndex, the
' coefficients and the IRI values. Options therefore persist across calls, and structure outputs
' reflect the last call. The correlation arrays, filtered profiles and index ranges are replaced
' only when a RunFilter call succeeds, so they stay Nothing until the first success and keep
' earlier results after a failure.
Option Strict On
Option Explicit On
Option Infer Off

Imports LORDATIX.Units
Imports LORDATIX.Common
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.GeoFramework
Imports System.ComponentModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Microsoft.Extensions.Logging

Imports ZaldaTix.Common.Filters
Imports ZaldaTix.Common.Analyses.Thresholds
Imports ZaldaTix.Common.Wavelengths

Friend NotInheritable Class CrossCorrelationFilter

    ''' <summary>
    ''' Each instance creates its own logger from the shared Instrumentation factory; RunFilter uses
    ''' it to record native errors and exceptions.
    ''' </summary>
    Private ReadOnly _Logger As ILogger(Of CrossCorrelationFilter) = Instrumentation.LoggerFactory.CreateLogger(Of CrossCorrelationFilter)()

#Region " Members "

    ''' <summary>
    ''' This holds both inputs and outputs: callers set inputs through the option properties, and
    ''' after ccfunc_pv4 returns, RunFilter and the read-only properties read the outputs from it.
    ''' </summary>
    Private moCCAnalysisInfo As NativeMethods.CCAnalysisInfoPV4
    ''' <summary>
    ''' The offsets and values are paired by index and always have the same length, the offsetCount
    ''' reported by the native call.
    ''' </summary>
    Private mfCorrelationOffsets() As Single
    Private mfCorrelationValues() As Single
    ''' <summary>
    ''' The filtered profiles are trimmed to the inclusive filter range reported for each profile.
    ''' </summary>
    Private mBasisFiltered() As Single
    Private _ComparisonFiltered() As Single

    ''' <summary>
    ''' These index ranges are taken from what the native call wrote back into the profile info
    ''' array, not from the selections passed in.
    ''' </summary>
    Private miBasisStartIndex As Integer
    Private miBasisStopIndex As Integer
    Private miCompStartIndex As Integer
    Private miCompStopIndex As Integer
    Private miBasisFilteredStartIndex As Integer
    Private miBasisFilteredStopIndex As Integer
    Private miCompFilteredStartIndex As Integer
    Private miCompFilteredStopIndex As Integer

#End Region


#Region " Properties "

    ''' <summary>
    ''' This and the next three properties pass values straight through to the native structure;
    ''' nothing is validated here.
    ''' </summary>
    Friend Property DecimationFactor() As Integer
        Get
            Return moCCAnalysisInfo.DecimationFactor
        End Get
        Set(ByVal Value As Integer)
            moCCAnalysisInfo.DecimationFactor = Value
        End Set
    End Property

    Friend Property MaxAdjustment() As Single
        Get
            Return moCCAnalysisInfo.MaxAdjustment
        End Get
        Set(ByVal Value As Single)
            moCCAnalysisInfo.MaxAdjustment = Value
        End Set
    End Property

    Friend Property MaxScanOffset() As Single
        Get
            Return moCCAnalysisInfo.MaxOffset
        End Get
        Set(ByVal value As Single)
            moCCAnalysisInfo.MaxOffset = value
        End Set
    End Property

    Friend Property ReturnFilteredProfiles() As eLORDATIXYesNo
        Get
            Return moCCAnalysisInfo.ReturnFilteredProfiles
        End Get
        Set(ByVal Value As eLORDATIXYesNo)
            moCCAnalysisInfo.ReturnFilteredProfiles = Value
        End Set
    End Property

    ''' <summary>
    ''' The native structure takes eLORDATIXYesNo rather than Boolean, so these write-only flags
    ''' map True to YES and False to NO.
    ''' </summary>
    Friend WriteOnly Property AdjustSampleInterval() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                moCCAnalysisInfo.AdjustSampleInterval = eLORDATIXYesNo.eLORDATIXYes
            Else
                moCCAnalysisInfo.AdjustSampleInterval = eLORDATIXYesNo.eLORDATIXNo
            End If
        End Set
    End Property

    Friend WriteOnly Property UseDecimation() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                moCCAnalysisInfo.UseDecimation = eLORDATIXYesNo.eLORDATIXYes
            Else
                moCCAnalysisInfo.UseDecimation = eLORDATIXYesNo.eLORDATIXNo
            End If
        End Set
    End Property

    Friend WriteOnly Property UsePadding() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                moCCAnalysisInfo.UsePadding = eLORDATIXYesNo.eLORDATIXYes
            Else
                moCCAnalysisInfo.UsePadding = eLORDATIXYesNo.eLORDATIXNo
            End If
        End Set
    End Property

    Friend WriteOnly Property UseUpsampling() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                moCCAnalysisInfo.UseUpsampling = eLORDATIXYesNo.eLORDATIXYes
            Else
                moCCAnalysisInfo.UseUpsampling = eLORDATIXYesNo.eLORDATIXNo
            End If
        End Set
    End Property

    Friend WriteOnly Property CalledByAPS() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                moCCAnalysisInfo.CalledByAPS = eLORDATIXYesNo.eLORDATIXYes
            Else
                moCCAnalysisInfo.CalledByAPS = eLORDATIXYesNo.eLORDATIXNo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only RunFilter assigns these arrays, and only after the native call succeeds.
    ''' </summary>
    Friend Property CorrelationOffsets() As Single()
        Get
            Return mfCorrelationOffsets
        End Get
        Private Set(ByVal Value As Single())
            mfCorrelationOffsets = Value
        End Set
    End Property

    Friend Property CorrelationValues() As Single()
        Get
            Return mfCorrelationValues
        End Get
        Private Set(ByVal Value As Single())
            mfCorrelationValues = Value
        End Set
    End Property

    ''' <summary>
    ''' This indexes with the MaxCorrelationIndex from the last call; RunFilter keeps results only
    ''' when that index lies within 0 to offsetCount - 1, so after a success the lookup is in range.
    ''' </summary>
    Friend ReadOnly Property MaximumCorrelationValue() As Single
        Get
            Return Me.CorrelationValues(moCCAnalysisInfo.MaxCorrelationIndex)
        End Get
    End Property

    Friend ReadOnly Property MaximumCorrelationOffset() As Single
        Get
            Return Me.CorrelationOffsets(moCCAnalysisInfo.MaxCorrelationIndex)
        End Get
    End Property

    Friend Property BasisFiltered() As Single()
        Get
            Return mBasisFiltered
        End Get
        Private Set(ByVal Value As Single())
            mBasisFiltered = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike BasisFiltered, this setter is not private, so code outside this class can replace the
    ''' array.
    ''' </summary>
    Friend Property ComparisonFiltered() As Single()
        Get
            Return _ComparisonFiltered
        End Get
        Set(ByVal Value As Single())
            _ComparisonFiltered = Value
        End Set
    End Property

    Friend Property BasisStartIndex() As Integer
        Get
            Return miBasisStartIndex
        End Get
        Private Set(ByVal Value As Integer)
            miBasisStartIndex = Value
        End Set
    End Property

    Friend Property BasisStopIndex() As Integer
        Get
            Return miBasisStopIndex
        End Get
        Private Set(ByVal Value As Integer)
            miBasisStopIndex = Value
        End Set
    End Property

    Friend Property CompStartIndex() As Integer
        Get
            Return miCompStartIndex
        End Get
        Private Set(ByVal Value As Integer)
            miCompStartIndex = Value
        End Set
    End Property

    Friend Property CompStopIndex() As Integer
        Get
            Return miCompStopIndex
        End Get
        Private Set(ByVal Value As Integer)
            miCompStopIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' These four filter indices are read-only and are set only inside RunFilter on success.
    ''' </summary>
    Friend ReadOnly Property BasisFilteredStartIndex() As Integer
        Get
            Return miBasisFilteredStartIndex
        End Get
    End Property

    Friend ReadOnly Property BasisFilteredStopIndex() As Integer
        Get
            Return miBasisFilteredStopIndex
        End Get
    End Property

    Friend ReadOnly Property CompFilteredStartIndex() As Integer
        Get
            Return miCompFilteredStartIndex
        End Get
    End Property

    Friend ReadOnly Property CompFilteredStopIndex() As Integer
        Get
            Return miCompFilteredStopIndex
        End Get
    End Property

    ''' <summary>
    ''' This and the following coefficient and IRI properties read outputs that the native call
    ''' wrote into the shared structure.
    ''' </summary>
    Friend ReadOnly Property AdjustedInterval() As Single
        Get
            Return moCCAnalysisInfo.AdjustedSampleInterval
        End Get
    End Property

    Friend ReadOnly Property ShapeCoefficient() As Single
        Get
            Return moCCAnalysisInfo.ShapeCoefficient
        End Get
    End Property

    Friend ReadOnly Property RoughnessCoefficient() As Single
        Get
            Return moCCAnalysisInfo.RoughnessCoefficient
        End Get
    End Property

    Friend ReadOnly Property BasisIRI() As Single
        Get
            Return moCCAnalysisInfo.BasisIRI
        End Get
    End Property

    Friend ReadOnly Property CandidateIRI() As Single
        Get
            Return moCCAnalysisInfo.CandidateIRI
        End Get
    End Property

    Friend ReadOnly Property IRIPercentDifference() As Single
        Get
            Return moCCAnalysisInfo.IRIPercentDifference
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Expands both selections against aoFiles, builds a two-entry profile info array with index 0
    ''' for the basis and index 1 for the comparison, then calls ccfunc_pv4. It returns True only
    ''' when the native call returns the YES code and reports at least one offset with an in-range
    ''' maximum index. Otherwise it logs aoFortranEvent and returns False. The Expand calls and
    ''' elevation reads run before the Try, so exceptions there reach the caller.
    ''' </summary>
    Friend Function RunFilter(ByVal aoBasis As SelectedProfile, ByVal aoComparison As SelectedProfile, ByVal aoFortranEvent As FortranEvent, ByVal aoFiles As IReadOnlyDictionary(Of String, DataFile)) As Boolean
        Dim basisExtendedSelection As ExpandedSelection = aoBasis.Expand(aoFiles)
        Dim compExtendedSelection As ExpandedSelection = aoComparison.Expand(aoFiles)

        ' The upper bound of 1 gives two elements, one per profile.
        Dim oProfilesInfo(1) As Analyses.CC.NativeMethods.CCProfileInfo

        Dim oBasisFilter As New WavelengthFilter(aoBasis.WavelengthFilterInputs)
        oProfilesInfo(0).FilterSettings = oBasisFilter.FortranStructure
        ' Both sample intervals and both elevation arrays are taken in feet, so the native routine
        ' sees one consistent unit.
        oProfilesInfo(0).SampleInterval = basisExtendedSelection.File.SampleInterval.GetValue(eUnit.Feet)
        oProfilesInfo(0).ProfileStartIndex = basisExtendedSelection.Section.StartIndex
        oProfilesInfo(0).ProfileStopIndex = basisExtendedSelection.Section.StopIndex
        ' The elevations come from the expanded file's profile selected by the selection's
        ' ProfileKey.
        Dim basisElevations() As Single = basisExtendedSelection.File.Profiles(aoBasis.ProfileKey.GetValue()).Elevation.GetValues(eUnit.Feet)

        Dim oCompFilter As New WavelengthFilter(aoComparison.WavelengthFilterInputs)
        oProfilesInfo(1).FilterSettings = oCompFilter.FortranStructure
        oProfilesInfo(1).SampleInterval = compExtendedSelection.File.SampleInterval.GetValue(eUnit.Feet)
        oProfilesInfo(1).ProfileStartIndex = compExtendedSelection.Section.StartIndex
        oProfilesInfo(1).ProfileStopIndex = compExtendedSelection.Section.StopIndex
        Dim compElevations() As Single = compExtendedSelection.File.Profiles(aoComparison.ProfileKey.GetValue()).Elevation.GetValues(eUnit.Feet)


        Try
            ' Fixed-size output buffers; the native routine reports how many entries it filled
            ' through offsetCount.
            Dim offsetBuffer(9999) As Single
            Dim valueBuffer(9999) As Single
            ' The filtered buffers are sized to the full elevation arrays so the native call has
            ' room for any filter range it writes.
            Dim filteredBasis(basisElevations.Length - 1) As Single
            Dim filteredComp(compElevations.Length - 1) As Single
            ' This starts at zero and is set by the native call to the number of buffer entries it
            ' filled.
            Dim offsetCount As Integer = 0
            If NativeMethods.ccfunc_pv4(basisElevations.Length, compElevations.Length, offsetCount, basisElevations, compElevations, moCCAnalysisInfo, oProfilesInfo, valueBuffer, offsetBuffer, filteredBasis, filteredComp, aoFortranEvent) = CInt(eLORDATIXYesNo.eLORDATIXYes) Then
                ' This guard keeps the Maximum* properties from indexing outside the trimmed
                ' arrays; a zero count or an out-of-range index is treated as a failure.
                If offsetCount > 0 AndAlso moCCAnalysisInfo.MaxCorrelationIndex >= 0 AndAlso moCCAnalysisInfo.MaxCorrelationIndex < offsetCount Then
                    ' The filter ranges are read back from the profile info array, where the
                    ' native call wrote them.
                    Me.miBasisFilteredStartIndex = oProfilesInfo(0).FilterStartIndex
                    Me.miBasisFilteredStopIndex = oProfilesInfo(0).FilterStopIndex
                    Me.miCompFilteredStartIndex = oProfilesInfo(1).FilterStartIndex
                    Me.miCompFilteredStopIndex = oProfilesInfo(1).FilterStopIndex

                    Me.BasisStartIndex = oProfilesInfo(0).ProfileStartIndex
                    Me.BasisStopIndex = oProfilesInfo(0).ProfileStopIndex
                    Me.CompStartIndex = oProfilesInfo(1).ProfileStartIndex
                    Me.CompStopIndex = oProfilesInfo(1).ProfileStopIndex

                    ' Only the first offsetCount entries are kept; the rest of each
                    ' 10000-entry buffer is dropped.
                    Me.CorrelationOffsets = New Single(offsetCount - 1) {}
                    Array.Copy(offsetBuffer, Me.CorrelationOffsets, offsetCount)

                    Me.CorrelationValues = New Single(offsetCount - 1) {}
                    Array.Copy(valueBuffer, Me.CorrelationValues, offsetCount)

                    ' The length is stop - start + 1 because the range is inclusive; for example,
                    ' start 10 and stop 59 give 50 entries. These are copied from index 0 of the
                    ' buffer, not from the start index.
                    Me.BasisFiltered = New Single(Me.BasisFilteredStopIndex - Me.BasisFilteredStartIndex) {}
                    Array.Copy(filteredBasis, Me.BasisFiltered, Me.BasisFiltered.Length)

                    Me.ComparisonFiltered = New Single(Me.CompFilteredStopIndex - Me.CompFilteredStartIndex) {}
                    Array.Copy(filteredComp, Me.ComparisonFiltered, Me.ComparisonFiltered.Length)

                    Return True
                Else
                    ' The native call succeeded but produced no usable offsets, so its event is
                    ' logged and the earlier results are left in place.
                    Instrumentation.AddError(aoFortranEvent, _Logger)
                End If
            Else
                Instrumentation.AddError(aoFortranEvent, _Logger)
            End If
        Catch ex As Exception
            ' Any exception during the native call or the copying is logged, and control falls
            ' through to return False.
            Instrumentation.AddException(ex, _Logger)
        End Try
        Return False
    End Function

End Class
