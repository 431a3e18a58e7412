' Declares entry points in a native library for histogram, roughness index, precision and bias,
' spectral density, ride-quality segment statistics and cross-correlation calculations, along with
' two structures passed to them by reference. Every entry point takes a FortranEvent by reference
' as its last argument and returns an Integer or a FortranReturnValue. Callers allocate every
' array themselves, including the ones marked Out that receive results, so their lengths must
' agree with the counts passed alongside them. The parameter order, types and structure layouts
' form the binary contract with the library and cannot be changed on the managed side alone.
Imports System.Runtime.InteropServices
Imports LORDATIX.Common

''' <summary>
''' The class is Friend and holds only Friend members, which keeps these declarations inside this
''' assembly.
''' </summary>
Friend NotInheritable Class NativeMethods

    ''' <summary>
    ''' The DllImport on ccfunc_pv4 reads the library name from this constant, while the Declare
    ''' statements repeat the literal, so renaming the library means changing both.
    ''' </summary>
    Private Const FortranDLL As String = "TGF_PV.dll"

    ''' <summary>
    ''' Declare statements use the Winapi calling convention, which is StdCall on Windows, and pass
    ''' each array as a pointer to its first element. The native side therefore learns lengths only
    ''' from the counts passed, such as NumPoints and NumIntervals.
    ''' </summary>
    Friend Declare Ansi Function histgrm_dlldrv Lib "TGF_PV.dll" (<[In]()> ByVal UseExclusions As eLORDATIXYesNo,
                                                                   <[In]()> ByVal NumIntervals As Integer,
                                                                   <[In]()> ByVal NumPoints As Integer,
                                                                   <[In]()> ByVal LowerBound As Single,
                                                                   <[In]()> ByVal UpperBound As Single,
                                                                   <[In]()> ByVal ClassInterval As Single,
                                                                   <[In]()> ByVal afThreshold As Single,
                                                                   <Out()> ByVal Values() As Single,
                                                                   <[In]()> ByVal ExclusionFlags() As Integer,
                                                                   <Out()> ByVal Frequencies() As Single,
                                                                   <Out()> ByRef PercentOutOfSpec As Single,
                                                                   <Out()> ByRef aoEvent As FortranEvent) As Integer

    ''' <summary>
    ''' Unlike most of the other declarations, this one returns FortranReturnValue rather than a
    ''' plain Integer. aiPointCount is the only size passed alongside afProfile and afRoughness, and
    ''' afRoughness is marked Out and must be allocated before the call.
    ''' </summary>
    Friend Declare Ansi Function wimindex_dlldrv Lib "TGF_PV.dll" (<[In]()> ByVal aiUseBridgingFilter As eLORDATIXYesNo,
                                                                    <[In]()> ByVal afSampleInterval As Single,
                                                                    <[In]()> ByVal afShroudingDistance As Single,
                                                                    <[In]()> ByVal aiPointCount As Integer,
                                                                    <[In]()> ByVal afProfile() As Single,
                                                                    <Out()> ByVal afRoughness() As Single,
                                                                    <Out()> ByRef aoEvent As FortranEvent) As FortranReturnValue

    ''' <summary>
    ''' The data arrays travel inside a structure passed by reference but marked In only, so the
    ''' marshaller copies the structure to native memory and does not copy changes back. Results
    ''' come back through the ByRef Out scalars.
    ''' </summary>
    Friend Declare Ansi Function pcbia_dlldrv Lib "TGF_PV.dll" (<[In]()> ByRef aoDataArrays As PB_DataArrays,
                                                                 <[In]()> ByVal afBasisArray() As Single,
                                                                 <Out()> ByRef afPrecision As Single,
                                                                 <Out()> ByRef afBiasAll As Single,
                                                                 <Out()> ByRef aiClassPrec As Integer,
                                                                 <Out()> ByRef aiClassBias As Integer,
                                                                 <Out()> ByRef aoEvent As FortranEvent) As Integer

    ''' <summary>
    ''' Alias binds the managed name FPSD to the export psd_dll, so callers use FPSD. The ePSDType
    ''' and eLORDATIXYesNo enums are passed by value as their underlying integer values.
    ''' </summary>
    Friend Declare Ansi Function FPSD Lib "TGF_PV.dll" Alias "psd_dll" (<[In]()> ByVal aiInputStartIndex As Integer,
                                                                         <[In]()> ByVal aiInputEndIndex As Integer,
                                                                         <[In]()> ByVal aiPSDType As Analyses.PSD.Filter.ePSDType,
                                                                         <[In]()> ByVal aiOctaveBands As eLORDATIXYesNo,
                                                                         <[In]()> ByVal aiBandsPerOctave As Integer,
                                                                         <[In]()> ByVal afConstantFrequencyInterval As Single,
                                                                         <[In]()> ByVal aiArraySize As Integer,
                                                                         <[In]()> ByVal afSampleInterval As Single,
                                                                         <[In]()> ByVal afInput() As Single,
                                                                         <[In]()> ByVal afFrequency() As Single,
                                                                         <[In]()> ByVal afPSD() As Single,
                                                                         <Out()> ByRef OutputStartIndex As Integer,
                                                                         <Out()> ByRef OutputStopIndex As Integer,
                                                                         <Out()> ByRef atEvent As FortranEvent) As Integer

    ''' <summary>
    ''' Takes a single data array; rideseg2chan_dlldrv below takes the same arguments but with
    ''' separate left and right elevation arrays in its place. Statistics and ActualLengthInSegment
    ''' are marked Out and must be allocated by the caller.
    ''' </summary>
    Friend Declare Ansi Function rideseg_dlldrv Lib "TGF_PV.dll" (<[In]()> ByVal Use250Filter As eLORDATIXYesNo,
                                                                   <[In]()> ByVal RQIndex As RideQualityIndex,
                                                                   <[In]()> ByVal SizeDataArray As Integer,
                                                                   <[In]()> ByVal DataArray() As Single,
                                                                   <[In]()> ByVal SampleInterval As Single,
                                                                   <[In]()> ByVal NumSegments As Integer,
                                                                   <[In]()> ByVal PointsPerSegment() As Integer,
                                                                   <Out()> ByVal Statistics() As Single,
                                                                   <Out()> ByVal ActualLengthInSegment() As Single,
                                                                   <Out()> ByRef FortranEvent As FortranEvent) As Integer

    ''' <summary>
    ''' Both elevation arrays share one SizeDataArray value, so they are expected to be the same
    ''' length.
    ''' </summary>
    Friend Declare Ansi Function rideseg2chan_dlldrv Lib "TGF_PV.dll" (<[In]()> ByVal Use250Filter As eLORDATIXYesNo,
                                                                        <[In]()> ByVal RQIndex As RideQualityIndex,
                                                                        <[In]()> ByVal SizeDataArray As Integer,
                                                                        <[In]()> ByVal LeftElevation() As Single,
                                                                        <[In]()> ByVal RightElevation() As Single,
                                                                        <[In]()> ByVal SampleInterval As Single,
                                                                        <[In]()> ByVal NumSegments As Integer,
                                                                        <[In]()> ByVal PointsPerSegment() As Integer,
                                                                        <Out()> ByVal Statistics() As Single,
                                                                        <Out()> ByVal ActualLengthInSegment() As Single,
                                                                        <Out()> ByRef FortranEvent As FortranEvent) As Integer

    ''' <summary>
    ''' Declared with DllImport rather than Declare, so the entry point, ANSI character set and
    ''' StdCall convention are stated explicitly. aoCCInfo and aoProfileInfo are both In and Out, so
    ''' settings go in and values the native code writes are copied back. The four Out arrays and
    ''' the ByRef point count receive results.
    ''' </summary>
    <DllImport(FortranDLL, EntryPoint:="ccfunc_pv4", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)>
    Friend Shared Function ccfunc_pv4(<[In]()> ByVal aiArraySizeRef As Integer,
                                      <[In]()> ByVal aiArraySizeTest As Integer,
                                      <Out()> ByRef aiNumberCrossCorrPoints As Integer,
                                      <[In]()> ByVal afDataArrayRef() As Single,
                                      <[In]()> ByVal afDataArrayTest() As Single,
                                      <[In](), Out()> ByRef aoCCInfo As CCAnalysisInfoPV4,
                                      <[In](), Out()> ByVal aoProfileInfo() As Analyses.CC.NativeMethods.CCProfileInfo,
                                      <Out()> ByVal afCorrCoeff() As Single,
                                      <Out()> ByVal afCorrCoeffOffset() As Single,
                                      <Out()> ByVal afOutArrayRef() As Single,
                                      <Out()> ByVal afOutArrayTest() As Single,
                                      <Out()> ByRef aoEvent As FortranEvent) As Integer
    End Function

    ''' <summary>
    ''' Holds ten fixed-size Single arrays laid out inline, one after another, in declared order.
    ''' The marshaller copies SizeConst elements of each, so each array should hold 1057 values,
    ''' which New(True) provides.
    ''' </summary>
    Friend Structure PB_DataArrays

        ''' <summary>
        ''' Field order is the native layout: adding, removing or reordering these fields shifts
        ''' every later array.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data01() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data02() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data03() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data04() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data05() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data06() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data07() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data08() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data09() As Single
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1057, ArraySubType:=UnmanagedType.R4)> Dim Data10() As Single

        ''' <summary>
        ''' Passing True allocates all ten arrays with upper bound 1056, that is 1057 elements, to
        ''' match SizeConst. False, or the default structure value, leaves every array Nothing.
        ''' </summary>
        Friend Sub New(ByVal abInitialize As Boolean)
            If abInitialize Then
                ReDim Data01(1056)
                ReDim Data02(1056)
                ReDim Data03(1056)
                ReDim Data04(1056)
                ReDim Data05(1056)
                ReDim Data06(1056)
                ReDim Data07(1056)
                ReDim Data08(1056)
                ReDim Data09(1056)
                ReDim Data10(1056)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' Carries the settings and results for ccfunc_pv4, passed In and Out by reference. Visual
    ''' Basic structures use sequential layout by default, so these fields map to the native
    ''' structure in declared order, and their types and order must stay in step with it.
    ''' </summary>
    Friend Structure CCAnalysisInfoPV4
        Public CalledByAPS As eLORDATIXYesNo
        Public ReturnFilteredProfiles As eLORDATIXYesNo
        Public UseDecimation As eLORDATIXYesNo
        Public DecimationFactor As Integer
        Public AdjustSampleInterval As eLORDATIXYesNo
        Public MaxAdjustment As Single
        Public UsePadding As eLORDATIXYesNo
        Public UseUpsampling As eLORDATIXYesNo
        Public MaxCorrelationIndex As Integer
        Public MaxOffset As Single
        Public NormalizedSampleInterval As Single
        Public AdjustedSampleInterval As Single
        Public CorrelationLevel As Single
        Public ShapeCoefficient As Single
        Public RoughnessCoefficient As Single
        Public OptimalDistanceOffset As Single
        Public BasisIRI As Single
        Public CandidateIRI As Single
        Public IRIPercentDifference As Single
    End Structure

End Class
