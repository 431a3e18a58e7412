' Runs the native window-index filter over one section's samples and turns its output into cropped
' results. The filtered array is trimmed to start 0.762 m in, and with bridging on to end 1.012 m
' early, then stored on aoResults and split into acceptable segments between LowerThreshold and
' UpperThreshold. Returns True only when the native call reports Success or Warning and nothing
' throws.
Imports System.Runtime.InteropServices

Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.OWL
	
	Partial Friend NotInheritable Class Filter
		
		Friend Function RunFilter(afSource() As Single, aoResults As Results) As Boolean
		  Dim fe As New FortranEvent
		  Dim laSource() As Single = afSource
		  Dim laResult(laSource.Length - 1) As Single
		  Dim lResult As FortranReturnValue
		  Dim liStartIndex As Integer
		  Dim loSegment As SegmentStats
		  Dim lbResult As Boolean
		  
		  Try
			  lResult = NativeMethods.wimindex_dlldrv(If(UseBridgingFilter, eLORDATIXYesNo.eLORDATIXYes, eLORDATIXYesNo.eLORDATIXNo), SampleInterval, ShroudingDistance, laSource.Length, laSource, laResult, fe)
			  ' Warning still counts as usable output below, yet it is logged here just like a
			  ' failure.
			  If lResult <> FortranReturnValue.Success Then
			    Instrumentation.Log(fe, GetType(Filter))
			  End If
			  
			  Select Case lResult
			    Case FortranReturnValue.Success, FortranReturnValue.Warning
			      'Crop the results at the first 0.762m of the section.
			      liStartIndex = CInt(0.762 / SampleInterval)
			      'Save the compressed start index.
			      aoResults.UncroppedStartIndex.SetValue(LocationOffset + liStartIndex)
			      ' Both crop lengths become sample counts through CInt rounding: with
			      ' SampleInterval 0.025 and 1000 samples, the start is 30 and the bridging stop
			      ' is 999 - 40 = 959, each before LocationOffset is added.
			      If UseBridgingFilter Then
			        aoResults.UncroppedStopIndex.SetValue(LocationOffset + laSource.GetUpperBound(0) - CInt(1.012 / SampleInterval))
			      Else
			        aoResults.UncroppedStopIndex.SetValue(LocationOffset + laSource.GetUpperBound(0))
			      End If
			      
			      'Crop the source data set.
			      ReDim laSource(aoResults.UncroppedStopIndex.GetValue - aoResults.UncroppedStartIndex.GetValue)
			      ' The cropped length is stop minus start plus one, so LocationOffset cancels
			      ' out; in the example, 930 values are copied from laResult starting at index 30.
			      Array.Copy(laResult, liStartIndex, laSource, 0, laSource.Length)
			      aoResults.WIMIndexCropped.SetValues(laSource, eUnit.MetersPerKM)
			      ' Segment indices are shifted by LocationOffset plus the crop start, so they
			      ' refer to uncropped locations.
			      FindAcceptableSegments(laSource, LowerThreshold, UpperThreshold, LocationOffset + liStartIndex, aoResults.AcceptableSegments)
			      For Each loSegment In aoResults.AcceptableSegments
			        loSegment.Value.InitializeUnits(Workspace.Options.UseMetric, eUnit.InchesPerMile, eUnit.MetersPerKM)
			      Next
			      
			      lbResult = True
			    Case Else
			      
			  End Select
			  
			Catch ex As Exception
			  Instrumentation.AddException(ex, GetType(Filter))
			End Try
			
			Return lbResult
		End Function
		
	End Class
	
End Namespace
