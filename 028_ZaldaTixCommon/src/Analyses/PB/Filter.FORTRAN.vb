' Wraps the native precision/bias routine: it passes the reference and compared arrays, and on
' Success copies precision, bias and both classifications into the result. Any other return is
' logged as an error with the native event details, and the result is left untouched.
Namespace Analyses.PB
	
	Partial Friend NotInheritable Class Filter
		
		''' <summary>
		''' The private constructor blocks instances; callers use the Shared RunFilter.
		''' </summary>
		Private Sub New()
		End Sub
		
		Friend Shared Function RunFilter(afReference As Single(),
		                                 aoDataArrays As NativeMethods.PB_DataArrays,
		                                 aoResult As Result) As Boolean
		  Dim lfBias As Single
		  Dim lfPrecision As Single
		  Dim liBiasClassification As Integer
		  Dim liPrecisionClassification As Integer
		  Dim fe As New FortranEvent
		  Dim lResult As Boolean
		  
		  Try
			  ' Only Success is accepted here, and Warning counts as failure.
			  If NativeMethods.pcbia_dlldrv(aoDataArrays, afReference, lfPrecision, lfBias, liPrecisionClassification, liBiasClassification, fe) = FortranReturnValue.Success Then
			    aoResult.Bias.SetValue(lfBias)
			    aoResult.BiasClassification.SetValue(liBiasClassification)
			    aoResult.Precision.SetValue(lfPrecision)
			    aoResult.PrecisionClassification.SetValue(liPrecisionClassification)
			    lResult = True
			  Else
			    Instrumentation.AddError(fe, GetType(Filter))
			  End If
			Catch ex As Exception
			  ' Exceptions are logged and turned into a False return.
			  Instrumentation.AddException(ex, GetType(Filter))
			End Try
			Return lResult
		End Function
		
	End Class
	
End Namespace
