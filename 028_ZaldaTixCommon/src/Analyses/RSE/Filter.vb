' Runs a native filter routine on an elevation profile and fills a Result with its output. Callers
' set the cutoff wavelength and sample spacing first, because RunFilter passes those fields to the
' native call unchanged. On success it stores the acceleration value, the full and cropped
' deviation, the crop bounds and the peak defect segments. On failure it records the routine's
' error code and returns False.
#Region " Imports "

Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports LORDATIX.Profiles

#End Region

Namespace Analyses.RSE
	
	' Filter the profile
	Friend NotInheritable Class Filter
#Region " Members "
		Private mfCutOffWavelength As Single
		Private mfFilterSpacing As Single
#End Region
#Region " STATIC -- C to VB Translations "

		''' <summary>
		''' The output array must be allocated by the caller with the input's length, because the
		''' routine writes into it in place. The ByRef outputs return the acceleration value, the
		''' left and right crop indices and an error event.
		''' </summary>
		Private Declare Function rse_dlldrv Lib "TGF_PV3.dll" (
			<[In]()> ByVal npts As Integer, <[In]()> ByVal ds As Single, <[In]()> ByVal cutoff As Single,
			<[In]()> ByVal hinp_array As Single(), <Out()> ByVal hclos_array As Single(),
			<Out()> ByRef amdn As Single, <Out()> ByRef lpt As Integer, <Out()> ByRef rpt As Integer,
			<Out()> ByRef jerr As FortranEvent) _
		As Integer

#End Region

#Region " Methods "
		' Set the wave length cutoff.
		Friend Sub SetCutOffWavelength(ByVal afCutOff As Single)
			Me.mfCutOffWavelength = afCutOff
		End Sub

		' Set the filter spacing.
		Friend Sub SetFilterSpacing(ByVal afSpacing As Single)
			Me.mfFilterSpacing = afSpacing
		End Sub

		' Run the filter on the elevation.
		Friend Function RunFilter(ByRef heights() As Single, ByVal human_factor_threshold As Single, ByVal dResult As Result) As Boolean
			' In VB an array declared with upper bound npts has npts + 1 elements, so the output
			' array has the same length as heights.
			Dim npts As Integer = heights.Length - 1
			Dim fortran_heights_array(npts) As Single
			Dim amdn As Single, lpt As Integer, rpt As Integer
			Try
				Dim jerr As FortranEvent
				Dim filter_success As Integer = -1

				filter_success = rse_dlldrv(heights.Length, Me.mfFilterSpacing, Me.mfCutOffWavelength,
																						heights, fortran_heights_array,
																						amdn, lpt, rpt, jerr)

				' Only a return code of 1 counts as success. Any other code stores jerr on the
				' result and falls through to return False.
				If filter_success = 1 Then
					' Initialize results
					dResult.Acceleration.SetValue(amdn, LORDATIX.eUnit.MetersPerSecondSquared)
					dResult.Deviation().SetValues(fortran_heights_array, LORDATIX.eUnit.Millimeter)
					' The crop bounds are inclusive, so the array holds rpt - lpt + 1 values. For
					' example, lpt = 10 and rpt = 19 copy the 10 samples at indices 10 through 19.
					Dim cropped_profile_values(rpt - lpt) As Single
					Array.Copy(fortran_heights_array, lpt, cropped_profile_values, 0, cropped_profile_values.Length)
					dResult.DeviationCropped.SetValues(cropped_profile_values, LORDATIX.eUnit.Millimeter)
					dResult.UncroppedStartIndex.SetValue(lpt)
					dResult.UncroppedStopIndex.SetValue(rpt)

					'and identify all of the defects
					Call Globals.FindDefectsPeak(fortran_heights_array, human_factor_threshold, dResult.DeviationSegments)
					For Each segment As SegmentStats In dResult.DeviationSegments
						segment.Value.InitializeUnits(LORDATIX.eUnit.Millimeter, LORDATIX.eUnit.Meter, LORDATIX.eUnit.Foot)
						segment.Value.SetUnitSystem(Application.Options.UseMetric)
					Next

					Return True
				Else ' error occurred in FORTRAN code.
					dResult.SetFortranError(jerr)
				End If
			Catch ex As Exception
				' An exception from the native call or from filling the results is logged and
				' turned into a False return instead of being rethrown.
				Application.EventLog.AddError(ex)
			End Try

			Return False ' failure because of data or sample interval.
		End Function


#End Region

	End Class
End Namespace
