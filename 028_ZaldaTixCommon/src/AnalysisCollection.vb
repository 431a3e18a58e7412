Imports System.Xml
Imports LORDATIX.Profiles



''' <summary>
''' Holds one analysis per eAnalysisType. The constructor adds all of them, so the indexer finds any
''' of these types.
''' </summary>
Public NotInheritable Class AnalysisCollection
	Implements IEnumerable(Of IAnalysis)

	''' <summary>
	''' Fires when any analysis changes
	''' </summary>
	Friend Event AnalysisChanged()

	Private ReadOnly moItems As New Dictionary(Of eAnalysisType, IAnalysis)

	Friend Sub New(aoUnitInfo As UnitInformation, aoFiles As DataFileCollection, aTemplates As AnalysisTemplateCollection)
		'Analysis initialization was done by Defaults in the past.
		'Now it's done using the analysis templates.

		AddAnalysis(New Analyses.PSD.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.RSE.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.PG.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.PC.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.RQ.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
        AddAnalysis(New Analyses.PB.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.AFM.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.APS.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.OWL.Analysis(aoUnitInfo.UsingMetric, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.SAM.Analysis(aoUnitInfo, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.CW.Analysis(aoUnitInfo, aoFiles), aTemplates, aoUnitInfo)
		AddAnalysis(New Analyses.Screener.Analysis(aoUnitInfo, aoFiles), aTemplates, aoUnitInfo)

	End Sub

	Public Function GetEnumerator() As IEnumerator(Of IAnalysis) Implements IEnumerable(Of IAnalysis).GetEnumerator
		Return moItems.Values.GetEnumerator()
	End Function
	''' <summary>
	''' This yields IAnalysis entries. A non-generic For Each over this collection
	''' gets analyses, as a generic one does.
	''' </summary>
	Public Function GetEnumerator1() As IEnumerator
		Return moItems.Values.GetEnumerator()
	End Function

	Private Function GetSecondEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return GetEnumerator1()
	End Function

	''' <summary>
	''' Provides access to an analysis by its specific ID
	''' </summary>
	''' <param name="aiID">The ID of the analysis to find</param>
	''' <returns>The desired analysis</returns>
	''' <remarks>
	''' Since all analysis types are always available from analysis collections, their references can be found more easily. 
	''' Use the member function Find if the ID of the desired analysis is known in advance, since the function returns 
	''' an error in the event that no analysis of the specified ID was found.
	''' </remarks>
	Default Public ReadOnly Property Item(aiID As eAnalysisType) As IAnalysis
		Get
			' Throws KeyNotFoundException for a type that was never added.
			Return moItems(aiID)
		End Get
	End Property

	Private Sub AddAnalysis(aoAnalysis As IAnalysis, aTemplates As AnalysisTemplateCollection, aUnits As UnitInformation)
		Dim eType As eAnalysisType = aoAnalysis.AnalysisType.GetValue()
		Dim aTemplate = aTemplates.FindDefaultTemplate(eType)

		' The template is loaded before the Changed handler is attached, so changes made while
		' loading do not raise AnalysisChanged.
		aoAnalysis.LoadFromTemplate(aTemplate, aUnits)

		AddHandler aoAnalysis.Changed, AddressOf Items_AnalysisChanged
		' Dictionary.Add throws on a duplicate key, so two analyses reporting the same type fail
		' construction.
		moItems.Add(eType, aoAnalysis)
	End Sub

	Public Function ContainsKey(key As eAnalysisType) As Boolean
		Return moItems.ContainsKey(key)
	End Function
	Friend Function ImportFromPV2(aoNode As XmlNode) As Boolean
		Dim bReadOK As Boolean = True

		Try
			For Each oAnalysisNode As XmlNode In aoNode.ChildNodes
				' A missing iType attribute throws, is caught below, and makes the import return
				' False.
				Dim eType As eAnalysisType = CInt(oAnalysisNode.SelectSingleNode("@iType").InnerText)
				Select Case eType
					' Obsolete types are mapped to their current types before lookup.
					Case eAnalysisType.CrossCorrelation
						eType = eAnalysisType.ProfilerCertification
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)
					Case eAnalysisType.SegmentedRideStats
						eType = eAnalysisType.RideQuality
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)
					Case eAnalysisType.RollingStraightedge
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)

					Case eAnalysisType.Profilograph
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)

					Case eAnalysisType.PowerSpectralDensity
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)

					Case eAnalysisType.Screener
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)

					Case eAnalysisType.SmoothnessAssurance
						bReadOK = Me(eType).LoadFromPV2(oAnalysisNode)

					' Unlisted types are skipped and count as read successfully.
					Case Else
						eType = 0
						bReadOK = True

				End Select

				' The first failed analysis stops the import, and later nodes are not read.
				If Not bReadOK Then
					Exit For
				End If
			Next
		Catch ex As Exception
			bReadOK = False
			Instrumentation.AddException(ex, GetType(AnalysisCollection))
		End Try

		Return bReadOK
	End Function

	''' <summary>
	''' Loads the class from a generic ZipFile.
	''' </summary>
	Friend Sub Load(aoZipFile As ICSharpCode.SharpZipLib.Zip.ZipFile)
		' One document is reused. Each Load replaces its previous contents.
		Dim oDoc As New XmlDocument

		For Each oAnalysis As IAnalysis In Me
			Dim oEntry = aoZipFile.GetEntry(oAnalysis.Filename)
			' Analyses with no entry in the archive keep the values loaded from their template.
			If oEntry IsNot Nothing Then
				Using oInput = aoZipFile.GetInputStream(oEntry)
					Using oXMLReader = XmlReader.Create(oInput, New XmlReaderSettings())
						oDoc.Load(oXMLReader)
					End Using
				End Using
				oAnalysis.LoadFromFile(oDoc.DocumentElement)
			End If
		Next
	End Sub

	Private Sub Items_AnalysisChanged(sender As Object, e As EventArgs)
		RaiseEvent AnalysisChanged()
	End Sub

End Class
