' Manages a precision/bias analysis over a set of selected elevation profiles. The constructor
' subscribes to the data-file collection, so removing or changing any file or section used by a
' selection clears the results. Analyze reads each selection's elevations in meters, sends the
' reference profile and up to ten others to Filter.RunFilter, and that call fills the single
' Results object. Validate checks the profile count, the basis, each section's length and each
' sample interval. Save, LoadFromFile and CreateTemplateXml move properties and selections to and
' from XML.
Imports System.ComponentModel
Imports System.Xml

Imports LORDATIX.ComponentModel
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units

Imports RalteDex.Maps.ComponentModel

Namespace Analyses.PB
  Public NotInheritable Class Analysis
    Inherits IAnalysis
    
#Region " Events "
	
	  ''' <summary>
	  ''' Raised by ClearResults with no arguments, so handlers must re-read Analyzed or Results
	  ''' themselves.
	  ''' </summary>
	  Public Event StateChanged As StateChangedEventHandler
		
#End Region
	
#Region " Backing Store "
	
	  Private mbAnalyzed As Boolean
	  ''' <summary>
	  ''' Created once and never replaced; each Analyze overwrites its values, and ClearResults
	  ''' leaves them in place.
	  ''' </summary>
	  Private _Results As New Result
	  Private _Filename As String
		
#End Region
	
#Region " Public Properties "
		
		''' <summary>
		''' Gets whether this analysis has recently been run.
		''' </summary>
		Public Property Analyzed As Boolean
			Get
				Return mbAnalyzed
			End Get
			Private Set(value As Boolean)
				mbAnalyzed = value
			End Set
		End Property
		
		Public ReadOnly Property Results As Result
			Get
				Return _Results
			End Get
		End Property
		
		Public Overrides ReadOnly Property Filename As String
			Get
				Return _Filename
			End Get
		End Property
		
		''' <summary>
		''' This analysis has no template key, so it always reports Nothing.
		''' </summary>
		Public Overrides ReadOnly Property TemplateKey As TGString
			Get
				Return Nothing
			End Get
		End Property
		
#End Region
	
#Region " Public Methods "
		
		''' <summary>
		''' The selections that use the removed file are dropped before the results are cleared;
		''' files that no selection uses are ignored.
		''' </summary>
		Private Sub Files_FileRemoved(asFileKey As String, asName As String)
			
			If SelectedProfiles.ContainsFile(asFileKey) Then
				SelectedProfiles.RemoveByFile(asFileKey)
				ClearResults()
			End If
			
		End Sub
		
		Private Sub Files_FileDataChanged(asFileKey As String)
			
			If SelectedProfiles.ContainsFile(asFileKey) Then
				ClearResults()
			End If
			
		End Sub
		
		''' <summary>
		''' Handles the events when a Data File has been Modified.
		''' </summary>
		''' <param name="asFileKey">A String; the Key of the Data File.</param>
		''' <param name="asSectionKey">A String; the Key of the Section.</param>
		''' <remarks>Clears the results.</remarks>
		Private Sub Files_SectionDataChanged(asFileKey As String, asSectionKey As String)
			
			' Only a selection matching both the file key and the section key invalidates the
			' results.
			If SelectedProfiles.Any(Function(item) item.FileKey.GetValue = asFileKey AndAlso item.SectionKey.GetValue = asSectionKey) Then
				ClearResults()
			End If
			
		End Sub
		
#End Region
		
#Region " Constructors "
	
	  Public Sub New(abUsingMetric As Boolean, aoFiles As DataFileCollection)
	    MyBase.New(abUsingMetric, aoFiles)
	    
	    AnalysisType.SetValue(eAnalysisType.PrecisionBias)
			_Filename = "AnalysisPB.xml"
	    
	    ' With no file collection, no handlers are attached, so later file changes never clear the
	    ' results.
	    If aoFiles IsNot Nothing Then
	      AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
					AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
	      AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
	    End If
	  End Sub
		
#End Region
	
#Region " Public Methods "
	
	  Public Overrides Function GetXmlDocument() As XmlDocument
	    Return CreateTemplateXml()
	  End Function
	  
	  Public Sub AddSelection(asFileKey As String, asProfileKey As String)
			Dim loSource As SelectedProfile
			
	    loSource = SelectedProfiles.Add(asFileKey, asProfileKey)

			' Each new selection covers the file's whole total section rather than one part of it.
			loSource.SectionKey.SetValue(Files(loSource.FileKey.GetValue).Sections.TotalSectionKey)
	  End Sub
	  
	  ''' <summary>
	  ''' Adds every profile whose channel type matches, in file and then profile order.
	  ''' </summary>
	  Public Sub AddSelection(aiProfileLocation As eChannelType, aoFiles As IEnumerable(Of DataFile))
			Dim loFile As DataFile
			
	    For Each loFile In aoFiles
	      For Each loProfile As LORDATIX.Profiles.Profile In loFile.Profiles
	        If loProfile.Type.GetValue = aiProfileLocation Then
	          AddSelection(loFile.Key.GetValue, loProfile.Key)
	        End If
	      Next
	    Next
	  End Sub
		
		Public Sub AddSelectionAll(aoFiles As IEnumerable(Of DataFile))
			Dim loFile As DataFile
			
	    For Each loFile In aoFiles
	      For Each loProfile As LORDATIX.Profiles.Profile In loFile.Profiles
	          AddSelection(loFile.Key.GetValue, loProfile.Key)
	      Next
	    Next
	  End Sub
	  
			''' <summary>
			''' Selection order decides the slot: the first non-reference profile goes to Data01,
			''' the tenth to Data10, and any beyond ten get no slot.
			''' </summary>
			Public Function Analyze() As Boolean
				Dim liIndex As Integer
				Dim laReference As Single() = Nothing
				Dim laElevations As Single()
				Dim loData As New NativeMethods.PB_DataArrays(True)
				Dim lbResult As Boolean
				
				For Each loProfile In SelectedProfiles
					laElevations = Files(loProfile.FileKey.GetValue).GetElevationArray(loProfile.ProfileKey.GetValue, loProfile.SectionKey.GetValue, eUnit.Meters)
					
					If loProfile.IsReference.GetValue Then
						' If more than one selection is marked as reference, the last one read
						' wins.
						laReference = laElevations
					Else
						liIndex += 1
						Select Case liIndex
							Case 1 : loData.Data01 = laElevations
							Case 2 : loData.Data02 = laElevations
							Case 3 : loData.Data03 = laElevations
							Case 4 : loData.Data04 = laElevations
							Case 5 : loData.Data05 = laElevations
							Case 6 : loData.Data06 = laElevations
							Case 7 : loData.Data07 = laElevations
							Case 8 : loData.Data08 = laElevations
							Case 9 : loData.Data09 = laElevations
							Case 10 : loData.Data10 = laElevations
						End Select
					End If
				Next
				
				' Analyzed turns True only when the filter succeeds; on failure it keeps its
				' previous value.
				If Filter.RunFilter(laReference, loData, Results) Then
					Analyzed = True
					lbResult = True
				End If
				
				Return lbResult
			End Function
	  
	  ''' <summary>
	  ''' Only the flag is reset; StateChanged is raised before OnChanged.
	  ''' </summary>
	  Public Sub ClearResults()
	    Analyzed = False
	    
	    RaiseEvent StateChanged()

			OnChanged()
	  End Sub
	  
	  Public Shared Function CreateTemplateXml() As XmlDocument
	    Dim loDocument As New XmlDocument
	    
	    ' The appended content reaches loDocument when the writer is closed at the end of the
	    ' Using block.
	    Using loWriter As System.Xml.XmlWriter = loDocument.CreateNavigator.AppendChild
	        loWriter.WriteStartDocument()
	        loWriter.WriteStartElement("AnalysisTemplate")
	          loWriter.WriteAttributeString("Version", "2")
	          'Write the Properties
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "1")
	            loWriter.WriteAttributeString("Name", "Key")
	            loWriter.WriteAttributeString("DataType", "9")
	            ' The same key value is written again below as TemplateKey, which ties the
	            ' template's properties to its analysis properties.
	            loWriter.WriteElementString("Value", "E5C5D583-2A34-40a7-B045-3E91C1FA12F8")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "2")
	            loWriter.WriteAttributeString("Name", "AnalysisType")
	            loWriter.WriteAttributeString("DataType", "15")
	            loWriter.WriteElementString("Value", "7")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "3")
	            loWriter.WriteAttributeString("Name", "IsOriginal")
	            loWriter.WriteAttributeString("DataType", "13")
	            loWriter.WriteElementString("Value", "true")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "4")
	            loWriter.WriteAttributeString("Name", "IsDefault")
	            loWriter.WriteAttributeString("DataType", "13")
	            loWriter.WriteElementString("Value", "true")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "5")
	            loWriter.WriteAttributeString("Name", "Name")
	            loWriter.WriteAttributeString("DataType", "9")
	            loWriter.WriteElementString("Value", "Original")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("Property")
	            loWriter.WriteAttributeString("ID", "6")
	            loWriter.WriteAttributeString("Name", "Comments")
	            loWriter.WriteAttributeString("DataType", "9")
	            loWriter.WriteElementString("Value", "Original defaults.")
	          loWriter.WriteEndElement()
	          loWriter.WriteStartElement("AnalysisProperties")
	            loWriter.WriteAttributeString("Version", "2")
	            loWriter.WriteStartElement("Property")
	              loWriter.WriteAttributeString("ID", "1")
	              loWriter.WriteAttributeString("Name", "TemplateKey")
	              loWriter.WriteAttributeString("DataType", "9")
	              loWriter.WriteElementString("Value", "E5C5D583-2A34-40a7-B045-3E91C1FA12F8")
	            loWriter.WriteEndElement()
	            ' Written empty, because a template carries no selections.
	            loWriter.WriteStartElement("SelectedProfiles")
	            loWriter.WriteEndElement()
	          loWriter.WriteEndElement()
	        loWriter.WriteEndElement()
	      loWriter.WriteEndDocument()
	    End Using
	             
	    Return loDocument
	  End Function
	  
	  Public Overrides Function LoadFromPV2(aoNode As XmlNode) As Boolean
	    ' Returns success without reading anything from the node.
	    Return True
	  End Function
	  
	  Public Overrides Sub LoadFromFile(aoNode As XmlNode)
	    LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)
	    
	    ' Selections are resolved against the current files, so this runs after the properties are
	    ' loaded.
	    SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)
	  End Sub
      
      Public Overrides Sub LoadFromTemplate(aTemplate As AnalysisTemplate, aoUnitInfo As UnitInformation)
      End Sub
	  
	  Public Overrides Sub Save(aoNode As XmlNode, abAsTemplate As Boolean)
	    LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)

			' Templates keep only the properties; the selections are saved only for a full save.
			If Not abAsTemplate Then
				SelectedProfiles.Save(aoNode)
			End If
	  End Sub
	  
	  Public Overrides Function Validate() As Boolean
	    Dim lbResult As Boolean
	    
	    ' Clears old messages first, so the list reflects only this run.
	    ValidationMessages.Clear()
	    
	    'There must be 11 Profile Selected.
	    If SelectedProfiles.Count <> 11 Then
	      AddValidationMessage(Languages.Strings.PBValidationProfileCount)
	    End If
	    
	    lbResult = (SelectedProfiles.Count = 11)
	    
	    ' The basis is checked only when exactly 11 profiles are selected.
	    If lbResult Then
	      lbResult = (SelectedProfiles.BasisSelection IsNot Nothing)
	      
	      If Not lbResult Then
	        AddValidationMessage(Languages.Strings.CCVSelectBasis)
	      End If
	    End If
	    
	    If lbResult Then
	      Dim loExpanded As ExpandedSelection
	    
	      ' The checks for each profile keep going after a failure, so every failing file adds its
	      ' own message.
	      For Each loSelected In SelectedProfiles
	        loExpanded = loSelected.Expand(Files.AsReadOnlyDictionary)
	        
	        'The Section must be exactly 1,056 points.
	        If loExpanded.Section.StopIndex - loExpanded.Section.StartIndex <> 1056 Then
	          lbResult = False
	          AddValidationMessage(loExpanded.File.Name & Languages.Strings.PBValidationPointCount)
	        End If
	        
	        'The sample interval must be 1.0.
	        If Math.Abs(loExpanded.File.SampleInterval.GetValue(eUnit.Feet) - 1.0F) >= 0.01 Then
	          lbResult = False
	          AddValidationMessage(loExpanded.File.Name & Languages.Strings.PBValidationInterval)
	        End If
	      Next
	    End If
	    
	    Return lbResult
	  End Function
	
#End Region
	
#Region " Nested Types "
	
	  Public Delegate Sub StateChangedEventHandler()
	
#End Region

	End Class
End Namespace
