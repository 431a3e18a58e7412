' Computes histogram statistics for a series of values through the native histgrm_dlldrv routine.
' The constructor fixes the threshold, its unit, the histogram inputs and whether the threshold is
' reversed. Analyze works out the usable length from the exclusion flags, converts the bounds, lot
' width and threshold into the values' unit, and calls the native routine. It then turns each lot
' percentage and the total bad percentage into distances by using that usable length and the
' sample interval.
Option Strict On
Option Explicit On
Option Infer Off

Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports LORDATIX.GeoFramework
Imports LORDATIX.Common

Friend NotInheritable Class HistogramFilter

#Region " Properties "

	Private _Threshold As Single
	Private ReadOnly Property Threshold() As Single
		Get
			Return Me._Threshold
		End Get
	End Property

	Private _ThresholdUnit As eUnit
	Private ReadOnly Property ThresholdUnit() As eUnit
		Get
			Return Me._ThresholdUnit
		End Get
	End Property

	Private _HistogramInputs As HistogramInputs
	Private ReadOnly Property HistogramInputs() As HistogramInputs
		Get
			Return Me._HistogramInputs
		End Get
	End Property

	Private _IsThresholdReversed As Boolean
	Private ReadOnly Property IsThresholdReversed() As Boolean
		Get
			Return Me._IsThresholdReversed
		End Get
	End Property

#End Region

#Region " Methods "

	Friend Sub New(ByVal aThreshold As Single, ByVal aThresholdUnit As eUnit, ByVal aLotInputs As HistogramInputs, ByVal aIsThresholdReversed As Boolean)
		Me._Threshold = aThreshold
		Me._ThresholdUnit = aThresholdUnit
		Me._HistogramInputs = aLotInputs
		Me._IsThresholdReversed = aIsThresholdReversed
	End Sub

	Friend Function Analyze(ByVal afValues() As Single, ByVal aValuesUnit As eUnit, ByVal aiExclusionFlags() As Integer, ByVal aoSampleInterval As TGSingle, ByVal aoResults As HistogramResults) As Boolean

		Dim oFortranEvent As New FortranEvent()

		'determine "usable" size of profile or section
		Dim iLength As Integer = aiExclusionFlags.Length - 1
		' Each run of n consecutive flags equal to 1 reduces iLength by n - 1, because the counter
		' starts at -1. For example, flags 0,1,1,1,0 start iLength at 4; the three 1s raise the
		' counter to 2, and the next 0 subtracts it, leaving 2. Flags other than 0 or 1 change
		' neither counter, and an empty array leaves iLength at -1.
		Dim iBadInARow As Integer = -1
		For i As Integer = 0 To aiExclusionFlags.Length - 1
			If aiExclusionFlags(i) = 0 Then
				If iBadInARow > 0 Then
					iLength -= iBadInARow
				End If
				iBadInARow = -1
			ElseIf aiExclusionFlags(i) = 1 Then
				iBadInARow += 1
			End If
		Next

		' A run that reaches the end of the array is never closed by a 0, so it is subtracted
		' here.
		If iBadInARow > 0 Then
			iLength -= iBadInARow
		End If

		' The lot count is taken from the Statistic array that this call sizes; with zero lots,
		' Analyze returns False before calling the native routine.
		aoResults.CreateHistogramLots(Me.HistogramInputs)

		Dim iNumLots As Integer = aoResults.Statistic.Length
		Dim fPercentBad As Single
		Dim fHistStats() As Single

		If iNumLots > 0 Then
			ReDim fHistStats(iNumLots - 1)
		Else
			Return False
		End If

		Dim lowerBound As Single
		Dim upperBound As Single
		Dim lotWidth As Single
		Dim currentThresh As Single

		' Values with no unit use the inputs' raw values and the threshold unconverted; otherwise
		' everything is converted into aValuesUnit.
		If aValuesUnit = eUnit.None Then
			lowerBound = Me.HistogramInputs.LowerBound.GetValue()
			upperBound = Me.HistogramInputs.UpperBound.GetValue()
			lotWidth = Me.HistogramInputs.Interval.GetValue()
			currentThresh = Me.Threshold
		Else
			lowerBound = Me.HistogramInputs.LowerBound.GetValue(aValuesUnit)
			upperBound = Me.HistogramInputs.UpperBound.GetValue(aValuesUnit)
			lotWidth = Me.HistogramInputs.Interval.GetValue(aValuesUnit)
			UnitConversion.ConvertScalar(Me.Threshold, currentThresh, Me.ThresholdUnit, aValuesUnit)
		End If

		'call fortran
		Try
			Dim nRetVal As Integer = NativeMethods.histgrm_dlldrv(eLORDATIXYesNo.eLORDATIXYes, iNumLots, afValues.Length, lowerBound, upperBound, lotWidth, currentThresh, afValues, aiExclusionFlags, fHistStats, fPercentBad, oFortranEvent)

			If nRetVal = 1 Then
				For i As Integer = 0 To iNumLots - 1
					aoResults.Statistic.SetValue(fHistStats(i), i)
					' Distance is the percentage divided by 100, times iLength, times the sample
					' interval; for example, 25 percent with iLength 200 and interval 0.5 gives
					' 25, in the interval's unit.
					aoResults.Distance.SetValue((((fHistStats(i) * 0.01F) * iLength) * aoSampleInterval.GetValue()), i, aoSampleInterval.Unit.ID)
				Next

				' The reversal affects only the total percentage and distance, not the per-lot
				' statistics stored above.
				If Me.IsThresholdReversed = True Then
					fPercentBad = 100 - fPercentBad
				End If

				aoResults.TotalPercentBad.SetValue(fPercentBad)
				aoResults.TotalDistanceBad.SetValue(((fPercentBad * 0.01F) * iLength) * aoSampleInterval.GetValue(), aoSampleInterval.Unit.ID)
				Return True

			Else
				' A nonzero-one return logs the native event and falls through to return False.
				Instrumentation.AddError(oFortranEvent, GetType(HistogramFilter))
			End If

		Catch ex As Exception
			Instrumentation.AddException(ex, GetType(HistogramFilter))
		End Try
		Return False

	End Function

#End Region

End Class
