' Runs one wavelength filter over an array of samples, either passing the data through unchanged
' or handing it to the native TGFFilter routine. The constructor copies the filter type, the 250
' mm flag and the cutoffs that type uses, in meters, from a WavelengthFilterInputs. Every run then
' rebuilds the FilterConditioning structure from the private fields, so changes made through the
' Friend setters take effect on the next run. After the call, the full-length result is kept in
' mfOutput and the valid index range is read back from the structure. Two overloads also push the
' cropped values and the indices into a result object, and the third leaves them on this object
' for Output, OutputCropped and the index properties.
Option Strict On
Imports System.Runtime.InteropServices

Public NotInheritable Class WavelengthFilter
    ''' <summary>
    ''' Members number from 0 in order and are passed as integers to the native routine, so
    ''' reordering them changes what TGFFilter receives; the same holds for the other enums in the
    ''' structure.
    ''' </summary>
    Public Enum eFilterSubType As Integer
        None
        Bandpass
        Lowpass
        Highpass
        CascadingLowpass
        CascadingHighpass
    End Enum
    Public Enum eFilterMainType As Integer
        None
        MovingAverage
        IRI
        RN
        Butterworth
        AntiSmoothing
        Detrend
    End Enum
    Public Enum eFilterOutputType As Integer
        Unspecified = 0
        Elevation
        Slope
    End Enum
    Public Enum ePowerWeighting As Integer
        None
        ARS
        RMS
    End Enum
    ''' <summary>
    ''' Passed by reference to TGFFilter, so the field order and types make up the memory layout the
    ''' routine reads. It holds only Integer and Single fields, and reordering or retyping them
    ''' changes that layout.
    ''' </summary>
    Public Structure FilterConditioning
        Public MainFilterType As eFilterMainType
        Public SubFilterType As eFilterSubType
        Public OutputType As eFilterOutputType
        ''' <summary>
        ''' Sent as an eLORDATIXYesNo number (1 = yes, 2 = no), not as a Boolean, so 0 means
        ''' neither.
        ''' </summary>
        Public Apply250mmFilter As Integer
        Public InitializationBaseLength As Single
        Public LongWavelengthCutoff As Single
        Public ShortWavelengthCutoff As Single
        Public Velocity As Single 'For RN and IRI Filters
        ''' <summary>
        ''' Holds the ePowerWeighting ordinal as a Single (0, 1 or 2), written by InitializeFortran.
        ''' </summary>
        Public PowerWeighting As Single
        ''' <summary>
        ''' These two fields are never set on the managed side; RunFilter reads them after TGFFilter
        ''' returns and uses them as the bounds of the valid output.
        ''' </summary>
        Public OutputStartIndex As Integer
        Public OutputStopIndex As Integer
    End Structure

    ''' <summary>
    ''' Source of the codes written into Apply250mmFilter. No is 2 because it follows Yes = 1.
    ''' </summary>
    Private Enum eLORDATIXYesNo As Integer
        eLORDATIXYes = 1
        eLORDATIXNo
    End Enum
    ''' <summary>
    ''' Success is 1, so if TGFFilter throws, the default 0 left in leReturnValue makes RunFilter
    ''' return False.
    ''' </summary>
    Private Enum eFilterReturnValues As Integer
        Unspecified = 0
        Success
        Fail
    End Enum

    ''' <summary>
    ''' Receives an event record from TGFFilter. Each string is marshalled as a fixed 256-character
    ''' ANSI buffer inline in the structure.
    ''' </summary>
    Private Structure FortranEvent
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
        Dim Description As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
        Dim Source As String
        Dim Number As Integer
        Dim Type As Integer
    End Structure

    ''' <summary>
    ''' Bound by exact entry-point name with ANSI strings. The routine writes into the caller's
    ''' output buffer, so each RunFilter allocates afOutputArray to the input's length before
    ''' calling.
    ''' </summary>
    <DllImport("TGF_FilterDLL.dll", EntryPoint:="TGFFilter", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function TGFFilter(<[In]()> ByVal aiNumPoints As Integer _
                                    , <[In]()> ByVal aiStartIndex As Integer _
                                    , <[In]()> ByVal aiStopIndex As Integer _
                                    , <[In]()> ByVal afSampleInterval As Single _
                                    , <[In]()> ByRef aoParameters As FilterConditioning _
                                    , <[In]()> ByVal afInputArray() As Single _
                                    , <Out> ByVal afOutputArray() As Single _
                                    , <Out> ByRef aoEvent As FortranEvent _
                                      ) As eFilterReturnValues
    End Function

    ''' <summary>
    ''' Rebuilt field by field in InitializeFortran before each run and reused across runs, so any
    ''' field a case does not assign keeps its earlier value.
    ''' </summary>
    Private moFilterConditioning As FilterConditioning
    Private miFilterType As WavelengthFilterType.eWavelengthFilterType
    Private miOutputType As eFilterOutputType
    Private mbApply250mmFilter As Boolean
    ''' <summary>
    ''' mbApply250mmFilter and the cutoffs come from the constructor. miPowerWeighting and
    ''' mfInitializationBaseLength start at None and 0 and change only through the Friend setters.
    ''' </summary>
    Private miPowerWeighting As ePowerWeighting
    Private mfInitializationBaseLength As Single
    Private mfShortWavelengthCutoff As Single
    Private mfLongWavelengthCutoff As Single

    ''' <summary>
    ''' Valid output range from the last run: whatever TGFFilter wrote back, or the full input
    ''' bounds for the Unspecified type. Both are 0 until a run completes.
    ''' </summary>
    Private miOutputStartIndex As Integer
    Private miOutputStopIndex As Integer
    ''' <summary>
    ''' Full-length result of the last run; it is Nothing until RunFilter has run.
    ''' </summary>
    Private mfOutput() As Single

    ''' <summary>
    ''' FilterConditioning is a value type, so this returns a copy, and changing the copy does not
    ''' affect the filter.
    ''' </summary>
    Public ReadOnly Property FortranStructure As FilterConditioning
        Get
            Return moFilterConditioning
        End Get
    End Property

#Region "Properties Sorted Into Types"

#Region "Branching Properties"
    ''' <summary>
    ''' Switching the type here does not reread the cutoffs or recompute OutputType.
    ''' InitializeFortran remaps the main and sub type on the next run.
    ''' </summary>
    Friend Property FilterType As WavelengthFilterType.eWavelengthFilterType
        Get
            Return miFilterType
        End Get
        Set(value As WavelengthFilterType.eWavelengthFilterType)
            miFilterType = value
        End Set
    End Property
    Public Property OutputType As eFilterOutputType
        Get
            Return miOutputType
        End Get
        Set(value As eFilterOutputType)
            miOutputType = value
        End Set
    End Property
#End Region

#Region "Other Properties"
    ''' <summary>
    ''' Write-only; InitializeFortran turns the value into 0, 1 or 2.
    ''' </summary>
    Friend WriteOnly Property PowerWeighting As ePowerWeighting
        Set(value As ePowerWeighting)
            miPowerWeighting = value
        End Set
    End Property
    Friend WriteOnly Property Apply250mmFilter As Boolean
        Set(value As Boolean)
            mbApply250mmFilter = value
        End Set
    End Property
#End Region

#Region "Filter Cutoffs"
    Friend WriteOnly Property InitializationBaseLength As Single
        Set(value As Single)
            mfInitializationBaseLength = value
        End Set
    End Property
    Friend WriteOnly Property ShortWavelengthCutoff As Single
        Set(value As Single)
            mfShortWavelengthCutoff = value
        End Set
    End Property
    Friend WriteOnly Property LongWavelengthCutoff As Single
        Set(value As Single)
            mfLongWavelengthCutoff = value
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Returns the internal array itself, not a copy.
    ''' </summary>
    Public ReadOnly Property Output() As Single()
        Get
            Return mfOutput
        End Get
    End Property
    ''' <summary>
    ''' Needs a prior run, because it reads mfOutput's bounds. When the valid range spans the whole
    ''' array, it returns mfOutput itself; otherwise it copies the range into a new zero-based
    ''' array. Example: a 1000-point output (bounds 0 to 999) with start 10 and stop 989 gives a new
    ''' array of 980 values holding elements 10 through 989.
    ''' </summary>
    Public ReadOnly Property OutputCropped() As Single()
        Get
            If miOutputStartIndex = 0 And miOutputStopIndex = mfOutput.GetUpperBound(0) Then
                Return mfOutput
            Else
                Dim lfOutput(miOutputStopIndex - miOutputStartIndex) As Single
                Array.Copy(mfOutput, miOutputStartIndex, lfOutput, 0, (miOutputStopIndex - miOutputStartIndex) + 1)
                Return lfOutput
            End If
        End Get
    End Property
    Public ReadOnly Property OutputStartIndex() As Integer
        Get
            Return miOutputStartIndex
        End Get
    End Property
    Public ReadOnly Property OutputStopIndex() As Integer
        Get
            Return miOutputStopIndex
        End Get
    End Property


    ''' <summary>
    ''' Only the cutoff pair for the chosen type is read, converted to meters. Cutoffs the type does
    ''' not use stay 0, and types without a case here, such as IRI and PTRN, read none.
    ''' </summary>
    Public Sub New(ByVal aoInputs As WavelengthFilterInputs)

        miFilterType = aoInputs.FilterType.GetValue
        mbApply250mmFilter = aoInputs.Apply250Filter.GetValue

        Select Case miFilterType
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                mfShortWavelengthCutoff = aoInputs.BPShortCutoff.GetValue(eUnit.Meters)
                mfLongWavelengthCutoff = aoInputs.BPLongCutoff.GetValue(eUnit.Meters)
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                mfShortWavelengthCutoff = aoInputs.MABPShortCutoff.GetValue(eUnit.Meters)
                mfLongWavelengthCutoff = aoInputs.MABPLongCutoff.GetValue(eUnit.Meters)
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                mfLongWavelengthCutoff = aoInputs.HPLongCutoff.GetValue(eUnit.Meters)
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                mfShortWavelengthCutoff = aoInputs.LPShortCutoff.GetValue(eUnit.Meters)
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                mfLongWavelengthCutoff = aoInputs.MALongCutoff.GetValue(eUnit.Meters)
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                mfShortWavelengthCutoff = aoInputs.MAShortCutoff.GetValue(eUnit.Meters)
        End Select

        ' Marks IRI output as slope. RunFilter matches this by giving IRI results meter-per-meter
        ' units and every other type meters.
        If miFilterType = WavelengthFilterType.eWavelengthFilterType.IRI Then
            miOutputType = eFilterOutputType.Slope
        Else
            miOutputType = eFilterOutputType.Elevation
        End If

        ' Builds the structure now so that FortranStructure holds current settings before the
        ' first run.
        InitializeFortran()

    End Sub

    ''' <summary>
    ''' Maps power weighting None, ARS and RMS to 0, 1 and 2. A type without a case, such as
    ''' Unspecified, leaves MainFilterType and SubFilterType as they were. Types that set only
    ''' MainFilterType (AntiSmoothing, Detrend, IRI, PTRN) keep any SubFilterType from an earlier
    ''' mapping.
    ''' </summary>
    Private Sub InitializeFortran()
        With moFilterConditioning
            .ShortWavelengthCutoff = mfShortWavelengthCutoff
            .LongWavelengthCutoff = mfLongWavelengthCutoff
            ' Converts the Boolean into the 1 or 2 yes/no code the structure carries.
            If mbApply250mmFilter = True Then
                .Apply250mmFilter = eLORDATIXYesNo.eLORDATIXYes
            Else
                .Apply250mmFilter = eLORDATIXYesNo.eLORDATIXNo
            End If
            .InitializationBaseLength = mfInitializationBaseLength
            .OutputType = miOutputType
            If miPowerWeighting = ePowerWeighting.None Then
                .PowerWeighting = 0
            ElseIf miPowerWeighting = ePowerWeighting.ARS Then
                .PowerWeighting = 1
            ElseIf miPowerWeighting = ePowerWeighting.RMS Then
                .PowerWeighting = 2
            End If

            Select Case miFilterType
                Case WavelengthFilterType.eWavelengthFilterType.AntiSmoothing
                    .MainFilterType = eFilterMainType.AntiSmoothing
                Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                    .MainFilterType = eFilterMainType.Butterworth
                    .SubFilterType = eFilterSubType.Highpass
                Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                    .MainFilterType = eFilterMainType.Butterworth
                    .SubFilterType = eFilterSubType.Lowpass
                Case WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                    .MainFilterType = eFilterMainType.Butterworth
                    .SubFilterType = eFilterSubType.Bandpass
                Case WavelengthFilterType.eWavelengthFilterType.Detrend
                    .MainFilterType = eFilterMainType.Detrend
                Case WavelengthFilterType.eWavelengthFilterType.IRI
                    .MainFilterType = eFilterMainType.IRI
                    ' IRI and PTRN are the only cases that set Velocity, and both use the same
                    ' fixed value.
                    .Velocity = 79.9844
                Case WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                    .MainFilterType = eFilterMainType.MovingAverage
                    .SubFilterType = eFilterSubType.Bandpass
                Case WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                    .MainFilterType = eFilterMainType.MovingAverage
                    .SubFilterType = eFilterSubType.Highpass
                Case WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                    .MainFilterType = eFilterMainType.MovingAverage
                    .SubFilterType = eFilterSubType.Lowpass
                Case WavelengthFilterType.eWavelengthFilterType.PTRN
                    .MainFilterType = eFilterMainType.RN
                    .Velocity = 79.9844
            End Select

        End With
    End Sub

#Region "Run Filters"
    ''' <summary>
    ''' Fills aoResult and returns True only for the Unspecified pass-through or a Success code from
    ''' TGFFilter. Results are written whenever the call returns, even with Fail, so callers must
    ''' check the Boolean. If the call or the crop throws, the exception is caught and dropped, and
    ''' the function ends with its default False.
    ''' </summary>
    Public Function RunFilter(ByVal afSampleInterval As Single _
                              , ByRef afInput() As Single _
                              , ByVal aoResult As WavelengthFilterResult _
                              ) As Boolean
        Dim liInputStartIndex As Integer = afInput.GetLowerBound(0)
        Dim liInputStopIndex As Integer = afInput.GetUpperBound(0)
        Dim leReturnValue As eFilterReturnValues
        Dim loEvent As FortranEvent

        ' Rebuilt before branching so that setter changes are picked up.
        InitializeFortran()

        If miFilterType = WavelengthFilterType.eWavelengthFilterType.Unspecified Then
            ' Pass-through: the result gets the caller's array and its full bounds without a unit
            ' being set. mfOutput and the index fields keep the values from any earlier run.
            aoResult.CroppedValues.SetValues(afInput)
            aoResult.UncroppedStartIndex.SetValue(liInputStartIndex)
            aoResult.UncroppedStopIndex.SetValue(liInputStopIndex)
            leReturnValue = eFilterReturnValues.Success
        Else
            If miFilterType = WavelengthFilterType.eWavelengthFilterType.IRI Then
                ' The unit is set before the values are stored: meter per meter for IRI slope,
                ' meters for everything else.
                aoResult.CroppedValues.SetUnit(eUnit.MeterPerMeter, False)
            Else
                aoResult.CroppedValues.SetUnit(eUnit.Meters, False)
            End If
            ' The buffer gets the input's upper bound, so its length matches the point count
            ' passed to TGFFilter.
            ReDim mfOutput(afInput.GetUpperBound(0))
            Try
                ' moFilterConditioning is passed by reference, which lets the routine return the
                ' valid output range in its OutputStartIndex and OutputStopIndex fields.
                leReturnValue = TGFFilter(afInput.GetLength(0), liInputStartIndex, liInputStopIndex, afSampleInterval, moFilterConditioning, afInput, mfOutput, loEvent)
                miOutputStartIndex = moFilterConditioning.OutputStartIndex
                miOutputStopIndex = moFilterConditioning.OutputStopIndex
                ' Uses the same cropping rule as OutputCropped. The uncropped indices tell the
                ' caller where the cropped values sit within the full-length output.
                If miOutputStartIndex = 0 And miOutputStopIndex = mfOutput.GetUpperBound(0) Then
                    aoResult.CroppedValues.SetValues(mfOutput)
                Else
                    Dim lfOutput(miOutputStopIndex - miOutputStartIndex) As Single
                    Array.Copy(mfOutput, miOutputStartIndex, lfOutput, 0, (miOutputStopIndex - miOutputStartIndex) + 1)
                    aoResult.CroppedValues.SetValues(lfOutput)
                End If
                aoResult.UncroppedStartIndex.SetValue(miOutputStartIndex)
                aoResult.UncroppedStopIndex.SetValue(miOutputStopIndex)
            Catch ex As Exception
            End Try
        End If

        ' Any value other than Success, including the 0 left when TGFFilter throws, ends the
        ' function without a Return, so it yields False.
        If leReturnValue = eFilterReturnValues.Success Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Behaves like the WavelengthFilterResult overload but fills a WavelengthFilterResults2. Here
    ''' InitializeFortran runs only when the native routine will be called.
    ''' </summary>
    Public Function RunFilter(ByVal afSampleInterval As Single _
                              , ByRef afInput() As Single _
                              , ByVal aoResult As WavelengthFilterResults2 _
                              ) As Boolean
        Dim liInputStartIndex As Integer = afInput.GetLowerBound(0)
        Dim liInputStopIndex As Integer = afInput.GetUpperBound(0)
        Dim leReturnValue As eFilterReturnValues
        Dim loEvent As FortranEvent

        If miFilterType = WavelengthFilterType.eWavelengthFilterType.Unspecified Then
            aoResult.CroppedValues.SetValues(afInput)
            aoResult.UncroppedStartIndex.SetValue(liInputStartIndex)
            aoResult.UncroppedStopIndex.SetValue(liInputStopIndex)
            leReturnValue = eFilterReturnValues.Success
        Else
            InitializeFortran()
            If miFilterType = WavelengthFilterType.eWavelengthFilterType.IRI Then
                aoResult.CroppedValues.SetUnit(eUnit.MeterPerMeter, False)
            Else
                aoResult.CroppedValues.SetUnit(eUnit.Meters, False)
            End If
            ReDim mfOutput(afInput.GetUpperBound(0))
            Try
                leReturnValue = TGFFilter(afInput.GetLength(0), liInputStartIndex, liInputStopIndex, afSampleInterval, moFilterConditioning, afInput, mfOutput, loEvent)
                miOutputStartIndex = moFilterConditioning.OutputStartIndex
                miOutputStopIndex = moFilterConditioning.OutputStopIndex
                If miOutputStartIndex = 0 And miOutputStopIndex = mfOutput.GetUpperBound(0) Then
                    aoResult.CroppedValues.SetValues(mfOutput)
                Else
                    Dim lfOutput(miOutputStopIndex - miOutputStartIndex) As Single
                    Array.Copy(mfOutput, miOutputStartIndex, lfOutput, 0, (miOutputStopIndex - miOutputStartIndex) + 1)
                    aoResult.CroppedValues.SetValues(lfOutput)
                End If
                aoResult.UncroppedStartIndex.SetValue(miOutputStartIndex)
                aoResult.UncroppedStopIndex.SetValue(miOutputStopIndex)
            Catch ex As Exception
            End Try
        End If

        If leReturnValue = eFilterReturnValues.Success Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keeps the result only on this object, to be read afterwards through Output, OutputCropped
    ''' and the index properties.
    ''' </summary>
    Public Function RunFilter(ByVal afSampleInterval As Single _
                              , ByRef afInput() As Single _
                              ) As Boolean
        Dim liInputStartIndex As Integer = afInput.GetLowerBound(0)
        Dim liInputStopIndex As Integer = afInput.GetUpperBound(0)
        Dim leReturnValue As eFilterReturnValues
        Dim loEvent As FortranEvent

        InitializeFortran()

        If miFilterType = WavelengthFilterType.eWavelengthFilterType.Unspecified Then
            ' mfOutput now refers to the caller's array rather than a copy, so later changes to
            ' either array show in both.
            mfOutput = afInput
            miOutputStartIndex = liInputStartIndex
            miOutputStopIndex = liInputStopIndex
            leReturnValue = eFilterReturnValues.Success
        Else
            ReDim mfOutput(afInput.GetUpperBound(0))
            Try
                leReturnValue = TGFFilter(afInput.GetLength(0), liInputStartIndex, liInputStopIndex, afSampleInterval, moFilterConditioning, afInput, mfOutput, loEvent)
                ' The indices update only if the call returns. If it throws, they keep the
                ' previous run's values while mfOutput is already the new zero-filled buffer.
                miOutputStartIndex = moFilterConditioning.OutputStartIndex
                miOutputStopIndex = moFilterConditioning.OutputStopIndex
            Catch ex As Exception
            End Try
        End If

        If leReturnValue = eFilterReturnValues.Success Then
            Return True
        End If
    End Function
#End Region

End Class
