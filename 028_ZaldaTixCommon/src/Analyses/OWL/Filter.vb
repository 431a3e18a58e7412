Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.OWL
	
	Partial Friend NotInheritable Class Filter
		
#Region " Public Properties "

		''' <summary>
		''' The effect of the filter is that it removes high elevation and acceleration values from the data. A consequence of this is that the analysis of OWLs 
		''' does not start at the beginning of a section. Instead, it starts 0.762 meters after the start of the section, even if millimeters are being used 
		''' in the GUI. The start of the OWL is 0.762 meters after the start of the first OWL measurement. Thus, the start of the section for an OWL analysis is not 
		''' always a round number (such as SampleInterval * 7). The same is true of the end of a section. Although the end of the section plus one shroud distance 
		''' is a round number, the end of the window index values is not (the last window index distance measures 1.012 meters). The result of this starting point and
		''' ending point is that the locations of acceptable segments are not at round numbers.
		''' </summary>
		Friend Property SampleInterval As Single
		Friend Property UseBridgingFilter As Boolean
		Friend Property ShroudingDistance As Single
		Friend Property UpperThreshold As Single
		Friend Property LowerThreshold As Single
		Friend Property LocationOffset As Integer

#End Region

		''' <summary>
		''' Collects runs of values inside [afLowerThreshold, afUpperThreshold], with both ends
		''' inclusive. aoSegments is always cleared first, so an empty array leaves it empty. An
		''' offset of zero or less is never applied.
		''' </summary>
		Public Shared Sub FindAcceptableSegments(afArray() As Single,
		                                         afLowerThreshold As Single,
		                                         afUpperThreshold As Single,
		                                         aiOffsetIndex As Integer,
		                                         aoSegments As ICollection(Of SegmentStats))
		  Dim liIndex As Integer
		  Dim liStopIndex As Integer
		  Dim lbInCut As Boolean
		  Dim loSegment As SegmentStats = Nothing
		  
		  aoSegments.Clear()
		  liStopIndex = afArray.GetUpperBound(0)
		  
		  For liIndex = 0 To liStopIndex
		    If afArray(liIndex) > afUpperThreshold OrElse afArray(liIndex) < afLowerThreshold Then
		      If lbInCut Then
		        'Found an index to cut.
		        loSegment.StopIndex.SetValue(liIndex)
		        
		        If aiOffsetIndex > 0 Then
		          loSegment.AddLocationOffset(aiOffsetIndex)
		        End If
		        
		        aoSegments.Add(loSegment)
		        lbInCut = False
		      End If
		    ElseIf Not lbInCut Then
		      ' A new segment starts at the first in-range value after an out-of-range one, or at
		      ' index 0.
		      loSegment = New SegmentStats
		      loSegment.StartIndex.SetValue(liIndex)
		      
		      lbInCut = True 'In a cut.
		    End If
		  Next
		  
		  If lbInCut Then
		    ' A run that reaches the end stops at the last index, which is itself in range. So
		    ' here StopIndex is inclusive, unlike above.
		    loSegment.StopIndex.SetValue(liStopIndex)
		    
		    If aiOffsetIndex > 0 Then
		      loSegment.AddLocationOffset(aiOffsetIndex)
		    End If
		    
		    aoSegments.Add(loSegment)
		  End If
		End Sub
		
	End Class
	
End Namespace
