' Computes a PSD spectrum through the native FPSD routine and keeps the wave numbers, amplitudes
' and wave lengths from one run. The PSD type, octave-band settings and frequency interval must be
' set before RunFilter, which passes them through. Afterwards the cropped properties copy out only
' the index range FPSD reported, so they are meant to be read after a successful RunFilter.
Imports LORDATIX.Properties

Namespace Analyses.PSD
Friend NotInheritable Class Filter

	Public Enum ePSDType
		None = 0
		Elevation = 1
		Slope = 2
		Acceleration = 3
	End Enum

	Private miPSDType As ePSDType
	Private miOctaveBands As eLORDATIXYesNo
	Private miBandsPerOctave As Integer
	Private mfConstantFrequencyInterval As Single
	Private miOutputStartIndex As Integer
	Private miOutputStopIndex As Integer
	Private mfWaveLengths() As Single
	Private mfWaveNumbers() As Single
	Private mfAmplitude() As Single

	Friend ReadOnly Property WaveLengthsCropped() As Single()
		Get
			' The VB upper bound makes the copy inclusive, so start 2 and stop 5 give a
			' four-element array.
			Dim lfOut(miOutputStopIndex - miOutputStartIndex) As Single
			Array.Copy(mfWaveLengths, miOutputStartIndex, lfOut, 0, lfOut.Length)
			Return lfOut
		End Get
	End Property

	Friend ReadOnly Property WaveNumbersCropped() As Single()
		Get
			Dim lfOut(miOutputStopIndex - miOutputStartIndex) As Single
			Array.Copy(mfWaveNumbers, miOutputStartIndex, lfOut, 0, lfOut.Length)
			Return lfOut
		End Get
	End Property

	Friend ReadOnly Property AmplitudeCropped() As Single()
		Get
			Dim lfOut(miOutputStopIndex - miOutputStartIndex) As Single
			Array.Copy(mfAmplitude, miOutputStartIndex, lfOut, 0, lfOut.Length)
			Return lfOut
		End Get
	End Property

	Friend Property PSDType() As ePSDType
		Get
			Return miPSDType
		End Get
		Set(ByVal Value As ePSDType)
			miPSDType = Value
		End Set
	End Property

	Friend Property OctaveBands() As eLORDATIXYesNo
		Get
			Return miOctaveBands
		End Get
		Set(ByVal Value As eLORDATIXYesNo)
			miOctaveBands = Value
		End Set
	End Property

	Friend Property BandsPerOctave() As Integer
		Get
			Return miBandsPerOctave
		End Get
		Set(ByVal Value As Integer)
			miBandsPerOctave = Value
		End Set
	End Property

	Friend Property ConstantFrequencyInterval() As Single
		Get
			Return mfConstantFrequencyInterval
		End Get
		Set(ByVal Value As Single)
			mfConstantFrequencyInterval = Value
		End Set
	End Property

	Friend Function RunFilter(ByVal afSampleInterval As Single, ByRef afInput() As Single, ByRef aoFortranEvent As FortranEvent) As Boolean
		'input: waveNo in decreasing order
		'output: waveL in increasing order

		Dim liLastIndex As Integer = afInput.Length - 1
		' Each array matches the input length, and ReDim discards any earlier run's data and fills
		' it with zeros.
		ReDim mfWaveLengths(liLastIndex)
		ReDim mfWaveNumbers(liLastIndex)
		ReDim mfAmplitude(liLastIndex)
		' Only a return of 1 counts as success. The loop below reads miOutputStartIndex and
		' miOutputStopIndex right after this call, so they must mark the valid output span once it
		' returns.
		If NativeMethods.FPSD(0, liLastIndex, PSDType, OctaveBands, BandsPerOctave, ConstantFrequencyInterval, _
			1 + liLastIndex, afSampleInterval, afInput, _
			mfWaveNumbers, mfAmplitude, miOutputStartIndex, miOutputStopIndex, aoFortranEvent) = 1 Then

			' Wave lengths are reciprocals taken in reverse index order, e.g. wave numbers 0.5 and
			' 0.25 with start index 0 and stop index 1 give 4 and 2.
			For i As Integer = miOutputStartIndex To miOutputStopIndex
				' Only indices from start through stop are written, and entries outside that span
				' stay zero.
				mfWaveLengths(i) = 1.0F / mfWaveNumbers(miOutputStartIndex + miOutputStopIndex - i)
			Next

			Return True
		Else
			Return False
		End If

	End Function

End Class
End Namespace
