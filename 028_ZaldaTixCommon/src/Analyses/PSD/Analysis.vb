' Runs a power spectral density analysis on selected road profiles and holds that analysis's
' settings, selected profiles and per-profile results. The constructor creates each setting with
' its default, registers it in the base property collection and subscribes to data file and
' property events. Each of those handlers calls ClearResults when a change touches a selected
' profile or an analysis setting, so results are marked stale rather than recomputed. Analyze
' reads each selected profile's elevations in feet, optionally runs the wavelength filter, then
' runs the spectral filter twice, once for elevation and once for slope, and stores one Result per
' profile. Settings move through XML: CreateTemplateXml builds the default template, Save writes
' properties and filter inputs, and LoadFromFile, LoadFromPV2 and LoadFromTemplate read them back,
' mapping elevation chart types onto slope ones.
Imports System.Collections.ObjectModel
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties


Namespace Analyses.PSD

    ''' <summary>
    ''' Sealed PSD analysis built on IAnalysis, which supplies the Files, Properties,
    ''' SelectedProfiles, filter template and unit handling used throughout this class.
    ''' </summary>
    Public NotInheritable Class Analysis
        Inherits IAnalysis

#Region "Attributes..."
        ''' <summary>
        ''' Backing field for Analyzed; within this class only Analyze sets it to True, and only
        ''' after every selected profile produced both spectra.
        ''' </summary>
        Private mbAnalyzed As Boolean

#End Region 'Attributes...

#Region "Constructor..."
        ''' <summary>
        ''' aoFiles may be Nothing; then no file events are watched and file changes never clear
        ''' results, but the property ValueChanged subscription is made either way.
        ''' </summary>
        Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As DataFileCollection)
            MyBase.New(abUsingMetric, aoFiles)
            MyBase.AnalysisType.SetValue(eAnalysisType.PowerSpectralDensity)

            _Filename = "AnalysisPSD.xml"

            'Initialize the analysis properties now so that they can be used by the UI before the template is initialized.
            _TemplateKey = New LORDATIX.Properties.TGString(eProperty.TemplateKey, "TemplateKey")
            ' Same key text that CreateTemplateXml writes for both Key and TemplateKey, so a new
            ' analysis starts out matching the built-in default template.
            TemplateKey.SetValue("4E550BA1-43C1-4662-97F4-4C85680293D7")
            ' Each property must be in the base collection so XMLReader and XMLWriter load and
            ' save it and so Properties_ValueChanged receives its changes.
            MyBase.Properties.Add(TemplateKey)

            _UseOctaveBands = New LORDATIX.Properties.TGBoolean(eProperty.UseOctaveBands, "UseOctaveBands")
            ' These constructor defaults mirror the values written in the AnalysisProperties
            ' section of CreateTemplateXml.
            UseOctaveBands.SetValue(True)
            MyBase.Properties.Add(UseOctaveBands)

            _BandsPerOctave = New LORDATIX.Properties.TGInt32(eProperty.BandsPerOctave, "BandsPerOctave")
            BandsPerOctave.SetValue(12)
            MyBase.Properties.Add(BandsPerOctave)

            _ConstantFreqInterval = New LORDATIX.Properties.TGSingle(eProperty.ConstantFreqInterval, "ConstantFreqInterval")
            ' Registers cycles per foot and cycles per meter for this setting; Analyze always
            ' reads it back in cycles per foot to match the feet-based elevations.
            ConstantFreqInterval.InitializeUnits(Units.eUnit.CyclePerFeet, Units.eUnit.CyclePerFeet, Units.eUnit.CyclePerMeter)
            ConstantFreqInterval.SetValue(0.003048F)
            MyBase.Properties.Add(ConstantFreqInterval)

            _UseLogScale = New LORDATIX.Properties.TGBoolean(eProperty.UseLogScale, "UseLogScale")
            UseLogScale.SetValue(True)
            MyBase.Properties.Add(UseLogScale)

            _SelectedChart = New ChartType(eProperty.SelectedChart)
            ' Defaults to a slope chart; the load paths also convert elevation chart values to
            ' slope ones, so a loaded analysis ends on a slope chart whenever the stored value was
            ' one of the two elevation charts.
            SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)
            MyBase.Properties.Add(SelectedChart)

            ' Keyed by SelectedProfile.Key and filled only by Analyze; ClearResults does not empty
            ' it.
            _Results = New System.Collections.Generic.Dictionary(Of String, Result)

            If aoFiles IsNot Nothing Then
                ' File and section events let the analysis drop or redirect selections and flag
                ' results when the underlying data changes.
                AddHandler aoFiles.FileRemoved,       New DataFileCollection.FileRemovedEventHandler  (AddressOf Files_FileRemoved)
                AddHandler aoFiles.FileDataChanged,   New DataFileCollection.FileDataChangedEventHandler(AddressOf Files_FileDataChanged)
                AddHandler aoFiles.SectionDataChanged,New DataFileCollection.SectionDataChangedEventHandler(AddressOf Files_SectionDataChanged)
                AddHandler aoFiles.SectionRemoved,    New DataFileCollection.SectionRemovedEventHandler(AddressOf Files_SectionRemoved)
            End If
            ' Only BandsPerOctave, ConstantFreqInterval and UseOctaveBands changes act on this
            ' subscription; see Properties_ValueChanged.
            AddHandler MyBase.Properties.ValueChanged, AddressOf Properties_ValueChanged
        End Sub
#End Region 'Constructor...

#Region "Codes For Approval Applied"

        ''' <summary>
        ''' Raised only from ClearResults within this class; a successful Analyze does not raise it.
        ''' </summary>
        Public Event StateChanged()

#End Region ' Codes For Approval Applied

#Region "Public Methods..."
        ''' <summary>
        ''' Builds a fresh default template document on every call rather than returning stored
        ''' state.
        ''' </summary>
        Public Overrides Function GetXmlDocument() As System.Xml.XmlDocument
            Return CreateTemplateXml()
        End Function

        ''' <summary>
        ''' Adds a single profile to the selected PSD profiles using the file's default section.
        ''' </summary>
        ''' <param name="asFileKey">Key of the datafile.</param>
        ''' <param name="asProfileKey">Key of the profile.</param>
        ''' <returns>The added selected profile.</returns>
        ''' <remarks></remarks>
        Public Function AddSelection(ByVal asFileKey As String, ByVal asProfileKey As String) As SelectedProfile

            ' asFileKey must name a file in Files; the selection always uses that file's default
            ' section, whatever section other selections of the same file use.
            Dim lsSectionKey As String = Files(asFileKey).DefaultSectionKey.GetValue
            Dim oProf As SelectedProfile = MyBase.SelectedProfiles.Add(asFileKey, asProfileKey, lsSectionKey)

            ' Applying the filter template here gives a newly added selection the same treatment
            ' LoadFromTemplate gives existing selections.
            MyBase.ApplyFilterTemplate(oProf)

            Return oProf

        End Function

        ''' <summary>
        ''' Adds a profile collection to the selected PSD profiles.
        ''' </summary>
        ''' <param name="aiProfileLocation">Classification of profile type (Elevation, Grade).</param>
        ''' <param name="aoFiles">Collection of ZaldaTix datafiles.</param>
        ''' <remarks></remarks>
        Public Sub AddSelection(ByVal aiProfileLocation As eChannelType, ByVal aoFiles As IEnumerable(Of DataFile))

            ' Each matching profile goes through the single-profile AddSelection, so each gets its
            ' file's default section and the filter template; profiles of other channel types are
            ' skipped.
            For Each oDataFile As DataFile In aoFiles


                For Each oProf As Profile In oDataFile.Profiles

                    If oProf.Type.GetValue = aiProfileLocation Then

                        AddSelection(oDataFile.Key.GetValue, oProf.Key)

                    End If

                Next

            Next

        End Sub


        ''' <summary>
        ''' Adds all profile to the selected PSD profiles. Assumes elevation properties were selected by default.
        ''' </summary>
        ''' <param name="aoFiles">Collection of ZaldaTix datafiles.</param>
        ''' <remarks></remarks>
        Public Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of DataFile))

            ' Unlike the typed overload, no channel type check is made, so every profile of every
            ' file is added.
            For Each oDataFile As DataFile In aoFiles

                For Each oProf As Profile In oDataFile.Profiles

                    AddSelection(oDataFile.Key.GetValue, oProf.Key)

                Next

            Next

        End Sub


        ''' <summary>
        ''' Applies PSD analysis to selected profiles.
        ''' </summary>
        ''' <returns>Returns false if PSD is unsuccessful.</returns>
        ''' <remarks></remarks>
        Public Function Analyze() As Boolean

            ' One Filter instance serves all profiles; its settings are reassigned on each pass.
            ' EventData receives error details from RunFilter for Instrumentation.
            Dim FiltObj As New Filter
            Dim EventData As FortranEvent = Nothing

            ' Reset before any work so an early return leaves Analyzed False; since Results is
            ' cleared here, a failed run keeps only the results of profiles processed before the
            ' failure.
            Analyzed = False
            Results.Clear()

            ' Selections are sorted against the file dictionary before processing, so profiles are
            ' handled in that sorted order.
            SelectedProfiles.Sort(Files.AsReadOnlyDictionary)

            For Each oProf As SelectedProfile In SelectedProfiles

                Dim oDataFile As LORDATIX.Profiles.DataFile = Files(oProf.FileKey.GetValue)

                ' Elevations and sample interval are both taken in feet, so the filters work in
                ' one consistent unit and the result units set below are feet based.
                Dim dvals() As Single = oDataFile.GetElevationArray(oProf.ProfileKey.GetValue, oProf.SectionKey.GetValue, Units.eUnit.Feet)
                Dim interval As Single = oDataFile.SampleInterval.GetValue(Units.eUnit.Feet)

                ' The wavelength filter runs only when the selection's filter type is not None,
                ' and its output is requested as elevation so the spectral filter still receives
                ' elevations.
                If oProf.WavelengthFilterInputs.FilterType.GetValue <> eWavelengthFilterType.None Then

                    Dim wfr As WavelengthFilterResults = (New Filters.WavelengthFilter(oProf.WavelengthFilterInputs) With {.OutputType = Filters.eFilterOutputType.Elevation}).RunFilter(interval, dvals)

                    If wfr.Success = True Then

                        ' The uncropped filtered values replace the raw elevations as input to
                        ' both spectral passes.
                        dvals = wfr.UncroppedValues.GetValues

                    Else

                        ' A failed wavelength filter ends the whole run; nothing is passed to
                        ' Instrumentation on this path.
                        Return False
                    End If
                End If

                ' The result is created in the analysis's current unit system; SetUnitSystem later
                ' switches it when units change.
                Dim TResult As Result = New Result(MyBase.UsingMetric)

                FiltObj.BandsPerOctave = Me.BandsPerOctave.GetValue

                ' Read in cycles per foot to agree with the feet-based interval and elevations.
                FiltObj.ConstantFrequencyInterval = Me.ConstantFreqInterval.GetValue(Units.eUnit.CyclePerFeet)

                ' The boolean setting is translated to the filter's yes/no enumeration.
                If UseOctaveBands.GetValue = True Then
                    FiltObj.OctaveBands = eLORDATIXYesNo.eLORDATIXYes
                Else
                    FiltObj.OctaveBands = eLORDATIXYesNo.eLORDATIXNo
                End If

                FiltObj.PSDType = Filter.ePSDType.Elevation

                ' First pass computes the elevation spectrum; its cropped amplitudes, wavelengths
                ' and wave numbers are stored.
                If FiltObj.RunFilter(interval, dvals, EventData) Then

                    TResult.Elevation.SetValues(FiltObj.AmplitudeCropped, Units.eUnit.SQFeetFeetPerCycle)
                    TResult.WaveLength.SetValues(FiltObj.WaveLengthsCropped, Units.eUnit.FeetPerCycle)
                    TResult.WaveNumber.SetValues(FiltObj.WaveNumbersCropped, Units.eUnit.CyclePerFeet)

                    ' Second pass uses the same elevations and interval with only PSDType changed;
                    ' just the slope amplitudes are kept, and wavelength and wave number come from
                    ' the elevation pass.
                    FiltObj.PSDType = Filter.ePSDType.Slope

                    If FiltObj.RunFilter(interval, dvals, EventData) Then

                        TResult.Slope.SetValues(FiltObj.AmplitudeCropped, Units.eUnit.FeetPerCycle)

                        ' Dictionary.Add throws if two selected profiles share the same Key.
                        Results.Add(oProf.Key, TResult)

                        ' Success path: move straight to the next selection.
                        Continue For

                    Else

                        ' Slope pass failure: the error details are logged before the run stops.
                        Instrumentation.AddError(EventData, GetType(Analysis))

                        Return False

                    End If

                Else

                    ' Elevation pass failure: the slope pass is never attempted.
                    Instrumentation.AddError(EventData, GetType(Analysis))

                    Return False

                End If

            Next

            ' Reached only when every selection succeeded; with no selections this still returns
            ' True with an empty Results.
            Analyzed = True

            Return True

        End Function

        ''' <summary>
        ''' Marks results stale, raises StateChanged, then calls the base OnChanged; Results keeps
        ''' its entries until the next Analyze clears them.
        ''' </summary>
        Public Sub ClearResults()
            Me.Analyzed = False
            RaiseEvent StateChanged()

            OnChanged()
        End Sub

        ''' <summary>
        ''' Shared, so a default template can be built without an analysis. The root holds template
        ''' header properties, an AnalysisProperties section and a WavelengthFilterInputs section.
        ''' </summary>
        Public Shared Function CreateTemplateXml() As System.Xml.XmlDocument

            Dim oDoc As New System.Xml.XmlDocument
            Dim ONav As System.Xml.XPath.XPathNavigator = oDoc.CreateNavigator

            ' The writer from AppendChild commits its content into oDoc when disposed, so the
            ' Using block must end before the document is returned.
            Using XWriter As System.Xml.XmlWriter = ONav.AppendChild

                XWriter.WriteStartDocument()

                XWriter.WriteStartElement("AnalysisTemplate")

                XWriter.WriteAttributeString("Version", "2")

                ' Header properties (Key, AnalysisType, IsOriginal, IsDefault, Name, Comments)
                ' identify this as the original default template.
                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "1")
                XWriter.WriteAttributeString("Name", "Key")
                XWriter.WriteAttributeString("DataType", "9")
                XWriter.WriteElementString("Value", "4E550BA1-43C1-4662-97F4-4C85680293D7")
                XWriter.WriteEndElement()  'Key

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "2")
                XWriter.WriteAttributeString("Name", "AnalysisType")
                XWriter.WriteAttributeString("DataType", "15")
                XWriter.WriteElementString("Value", "2")
                XWriter.WriteEndElement() 'AnalysisType

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "3")
                XWriter.WriteAttributeString("Name", "IsOriginal")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'IsOriginal

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "4")
                XWriter.WriteAttributeString("Name", "IsDefault")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'IsDefault

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "5")
                XWriter.WriteAttributeString("Name", "Name")
                XWriter.WriteAttributeString("DataType", "9")
                XWriter.WriteElementString("Value", "Original")
                XWriter.WriteEndElement() 'Name

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "6")
                XWriter.WriteAttributeString("Name", "Comments")
                XWriter.WriteAttributeString("DataType", "9")
                XWriter.WriteElementString("Value", "Original defaults.")
                XWriter.WriteEndElement() 'Comments

                ' IDs 1 to 6 here match the eProperty values and names registered in the
                ' constructor; ID 7, UseWaveNumber, has no matching property in this class.
                XWriter.WriteStartElement("AnalysisProperties")

                XWriter.WriteAttributeString("Version", "2")

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "1")
                XWriter.WriteAttributeString("Name", "TemplateKey")
                XWriter.WriteAttributeString("DataType", "9")
                XWriter.WriteElementString("Value", "4E550BA1-43C1-4662-97F4-4C85680293D7")
                XWriter.WriteEndElement() 'TemplateKey

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "2")
                XWriter.WriteAttributeString("Name", "UseOctaveBands")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'UseOctaveBands

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "3")
                XWriter.WriteAttributeString("Name", "BandsPerOctave")
                XWriter.WriteAttributeString("DataType", "3")
                XWriter.WriteElementString("Value", "12")
                XWriter.WriteEndElement() 'BandsPerOctave

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "4")
                XWriter.WriteAttributeString("Name", "ConstantFreqInterval")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "133")
                XWriter.WriteAttributeString("DefaultUSCS", "133")
                XWriter.WriteAttributeString("DefaultMetric", "131")
                XWriter.WriteAttributeString("Range", "131")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "0.003048")
                XWriter.WriteEndElement() 'ConstantFreqInterval

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "5")
                XWriter.WriteAttributeString("Name", "UseLogScale")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'UseLogScale

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "6")
                XWriter.WriteAttributeString("Name", "SelectedChart")
                XWriter.WriteAttributeString("DataType", "15")
                XWriter.WriteElementString("Value", "3")
                XWriter.WriteEndElement() 'SelectedChart

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "7")
                XWriter.WriteAttributeString("Name", "UseWaveNumber")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'UseWaveNumber

                ' Templates carry an empty selection list, matching Save, which skips selections
                ' when writing a template.
                XWriter.WriteStartElement("SelectedProfiles")
                XWriter.WriteEndElement() 'SelectedProfiles

                XWriter.WriteEndElement() 'AnalysisProperties

                ' WavelengthFilterInputs is a sibling of AnalysisProperties under the root; Save
                ' finds it through the properties node's parent.
                XWriter.WriteStartElement("WavelengthFilterInputs")
                XWriter.WriteAttributeString("Version", "2")

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "1")
                XWriter.WriteAttributeString("Name", "FilterType")
                XWriter.WriteAttributeString("DataType", "15")
                XWriter.WriteElementString("Value", "0")
                XWriter.WriteEndElement() 'FilterType

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "2")
                XWriter.WriteAttributeString("Name", "Apply250Filter")
                XWriter.WriteAttributeString("DataType", "13")
                XWriter.WriteElementString("Value", "true")
                XWriter.WriteEndElement() 'Apply250Filter

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "3")
                XWriter.WriteAttributeString("Name", "LPShortCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "1.97")
                XWriter.WriteEndElement() 'LPShortCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "4")
                XWriter.WriteAttributeString("Name", "HPLongCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "100")
                XWriter.WriteEndElement() 'HPLongCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "5")
                XWriter.WriteAttributeString("Name", "BPShortCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "5")
                XWriter.WriteEndElement() 'BPShortCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "6")
                XWriter.WriteAttributeString("Name", "BPLongCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "100")
                XWriter.WriteEndElement() 'BPLongCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "7")
                XWriter.WriteAttributeString("Name", "MAShortCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "0.82")
                XWriter.WriteEndElement() 'MAShortCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "8")
                XWriter.WriteAttributeString("Name", "MALongCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "150")
                XWriter.WriteEndElement() 'MALongCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "9")
                XWriter.WriteAttributeString("Name", "MABPShortCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "0.82")
                XWriter.WriteEndElement() 'MABPShortCutoff

                XWriter.WriteStartElement("Property")
                XWriter.WriteAttributeString("ID", "10")
                XWriter.WriteAttributeString("Name", "MABPLongCutoff")
                XWriter.WriteAttributeString("DataType", "5")
                XWriter.WriteStartElement("Units")
                XWriter.WriteAttributeString("Current", "2")
                XWriter.WriteAttributeString("DefaultUSCS", "2")
                XWriter.WriteAttributeString("DefaultMetric", "7")
                XWriter.WriteAttributeString("Range", "2")
                XWriter.WriteEndElement()
                XWriter.WriteElementString("Value", "150")
                XWriter.WriteEndElement() 'MABPLongCutoff

                XWriter.WriteEndElement() 'WavelengthFilterInputs


                XWriter.WriteEndElement() 'AnalysisTemplate

                XWriter.WriteEndDocument()

            End Using

            Return oDoc
        End Function

        ''' <summary>
        ''' Events are turned off while loading so restored values do not reach
        ''' Properties_ValueChanged and clear results or the template; they are turned back on at
        ''' the end.
        ''' </summary>
        Public Overrides Sub LoadFromFile(ByVal aoNode As System.Xml.XmlNode)

            MyBase.Properties.AllowEvents = False

            XMLReader.LoadData(MyBase.Properties, aoNode)

            'Update old ChartType values to new.
            If SelectedChart.GetValue = ChartType.eChartType.ElevationWaveLength Then

                ' Each elevation chart maps to the slope chart on the same axis: wavelength to
                ' wavelength, wave number to wave number.
                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)

            ElseIf SelectedChart.GetValue = ChartType.eChartType.ElevationWaveNumber Then

                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveNumber)

            End If

            ' Selections are read after the properties and resolved against the files currently
            ' loaded.
            MyBase.SelectedProfiles.Read(aoNode, MyBase.Files.AsReadOnlyDictionary)

            MyBase.Properties.AllowEvents = True

        End Sub

        ''' <summary>
        ''' Reads the older format, where properties use an iID attribute and a vValue element.
        ''' SelectSingleNode returns Nothing for a missing node, so a missing ID makes the InnerText
        ''' access throw.
        ''' </summary>
        Public Overrides Function LoadFromPV2(ByVal aoNode As System.Xml.XmlNode) As Boolean

            MyBase.Properties.AllowEvents = False

            ' Graph Options
            ' Split Graph ID 1
            Dim ChartID As Integer = CInt(aoNode.SelectSingleNode("Property[@iID=1]/vValue").InnerText)

            ' Analysis Type ID 2 (Elevation = 1, Slope = 2)
            Dim AnalID As Integer = CInt(aoNode.SelectSingleNode("Property[@iID=2]/vValue").InnerText)

            ' Gather the chart type and analysis type. There are elevation, slope, split elevation and split slope analyses.
            ' In ZaldaTix 5, the elevation and slope spectra charts are combined (split charts are removed).
            If ChartID = 1 And AnalID = 1 Then
                ' The outcome depends only on AnalID: for ChartID 1 or 2, AnalID 1 gives
                ' SlopeWaveNumber and AnalID 2 gives SlopeWaveLength; for example ChartID 2 with
                ' AnalID 2 gives SlopeWaveLength. Any other pair leaves SelectedChart unchanged.
                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveNumber)
            ElseIf ChartID = 1 And AnalID = 2 Then
                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)
            ElseIf ChartID = 2 And AnalID = 1 Then
                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveNumber)
            ElseIf ChartID = 2 And AnalID = 2 Then
                SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)
            End If

            ' Use Log Scale
            UseLogScale.SetValue(CBool(aoNode.SelectSingleNode("Property[@iID=3]/vValue").InnerText))

            ' Use Octave Bands
            UseOctaveBands.SetValue(CBool(aoNode.SelectSingleNode("Property[@iID=13]/vValue").InnerText))

            ' Bands Per Octave
            BandsPerOctave.SetValue(CInt(aoNode.SelectSingleNode("Property[@iID=14]/vValue").InnerText))

            ' Constant Frequency Interval
            Zaldatix2Helpers.ImportProperty(aoNode, 15, ConstantFreqInterval)

            ' Old IDs 3, 13, 14 and 15 fed log scale, octave bands, bands per octave and the
            ' frequency interval above; events are restored, and reaching this line always returns
            ' True.
            MyBase.Properties.AllowEvents = True

            Return True
        End Function

        ''' <summary>
        ''' A Nothing template leaves the analysis untouched.
        ''' </summary>
        Public Overrides Sub LoadFromTemplate(ByVal aTemplate As ZaldaTix.Common.AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)

            If aTemplate IsNot Nothing Then

                XMLReader.LoadData(MyBase.Properties, aTemplate.AnalysisNode)
                ' Filter inputs are read into the base template and then applied to every existing
                ' selection so all selections follow the new template.
                MyBase.FilterTemplate.Read(aTemplate.FilterInputs)

                For Each oProf As SelectedProfile In MyBase.SelectedProfiles
                    MyBase.ApplyFilterTemplate(oProf)
                Next

                ' Results are cleared because the settings they were computed with may have
                ' changed; units are applied last so loaded values and cached results convert to
                ' the given system.
                ClearResults()
                SetUnitSystem(aoUnitInfo)

            End If

        End Sub

        Public Overrides Sub Save(ByVal aoNode As System.Xml.XmlNode, ByVal abAsTemplate As Boolean)

            XMLWriter.Write(MyBase.Properties, aoNode)
            ' aoNode must have a parent containing a WavelengthFilterInputs element, as in the
            ' CreateTemplateXml layout; otherwise SelectSingleNode yields Nothing for
            ' FilterTemplate.Save.
            MyBase.FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"))
            ' Selections belong to a working analysis only, so templates are written without them.
            If abAsTemplate = False Then
                MyBase.SelectedProfiles.Save(aoNode)
            End If

        End Sub

        Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As Common.UnitInformation)
            ' Base settings switch first, then each cached result switches with the metric flag
            ' from aoUnitInfo.
            MyBase.SetUnitSystem(aoUnitInfo)

            For Each aRes As Result In Results.Values
                aRes.SetUnitSystem(aoUnitInfo.UsingMetric)
            Next
        End Sub

        ''' <summary>
        ''' Works on raw template XML without an analysis instance and returns True only when it
        ''' changed the SelectedChart value, so the caller knows whether to persist. The stored text
        ''' is compared with the enum member's name.
        ''' </summary>
        Friend Shared Function UpdateTemplate(ByVal aoPropertiesNode As System.Xml.XmlNode) As Boolean

            'Update old ChartType values to new.
            If aoPropertiesNode.SelectSingleNode("Property[@ID=6]/Value").InnerText = ChartType.eChartType.ElevationWaveLength.ToString Then

                aoPropertiesNode.SelectSingleNode("Property[@ID=6]/Value").InnerText = ChartType.eChartType.SlopeWaveLength.ToString

                Return True

            ElseIf aoPropertiesNode.SelectSingleNode("Property[@ID=6]/Value").InnerText = ChartType.eChartType.ElevationWaveNumber.ToString Then

                aoPropertiesNode.SelectSingleNode("Property[@ID=6]/Value").InnerText = ChartType.eChartType.SlopeWaveNumber.ToString

                Return True

            End If

            Return False

        End Function

        Public Overrides Function Validate() As Boolean

            ' Messages are rebuilt from scratch on each call.
            ValidationMessages.Clear()

            Dim lbValid As Boolean

            ' No selections adds a message and leaves lbValid False, so the per-file check is
            ' skipped.
            If SelectedProfiles.Count = 0 Then
                AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectProfile)
            Else
                lbValid = True
            End If

            If lbValid Then
                ' Every file's selections must share a single section: a file with selections in
                ' S1 and S1 passes, while S1 and S2 give a distinct count of 2, fail and add one
                ' message for that file.
                For Each sFKey As String In MyBase.SelectedProfiles.FileKeys

                    ' Local copy so the lambda reads this iteration's file key.
                    Dim lsFKey As String = sFKey

                    Dim lbSameSection As Boolean = MyBase.SelectedProfiles.Where(Function(item) item.FileKey.GetValue = lsFKey).Select(Function(item) item.SectionKey.GetValue).Distinct.Count = 1

                    If lbSameSection = False Then
                        lbValid = False
                        AddValidationMessage(ZaldaTix.Languages.Strings.ValidationFileSameSection)
                    End If
                Next
            End If

            Return lbValid

        End Function
#End Region 'Public Methods...

#Region "Private Methods..."

        Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
            ' Files with no selections are ignored; otherwise their selections are removed and
            ' results flagged.
            If MyBase.SelectedProfiles.ContainsFile(asFileKey) Then
                MyBase.SelectedProfiles.RemoveByFile(asFileKey)
                ClearResults()
            End If
        End Sub

        Private Sub Files_FileDataChanged(ByVal asFileKey As String)
            ' Only data changes in files that have selections clear results.
            If Me.SelectedProfiles.ContainsFile(asFileKey) Then
                ClearResults()
            End If
        End Sub

        Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)

            ' Results clear only when a selection uses exactly this file and section pair.
            If SelectedProfiles.Any(Function(item) item.FileKey.GetValue = asFileKey AndAlso item.SectionKey.GetValue = asSectionKey) Then
                ClearResults()
            End If

        End Sub

        Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As eSectionType)

            Dim lbCleared As Boolean

            ' Selections on the removed section fall back to the file's total section instead of
            ' being dropped; the file must still be in Files.
            For Each oProf As SelectedProfile In SelectedProfiles

                If oProf.FileKey.GetValue = asFileKey AndAlso oProf.SectionKey.GetValue = asSectionKey Then

                    oProf.SectionKey.SetValue(Files(oProf.FileKey.GetValue).Sections.TotalSectionKey)

                    lbCleared = True

                End If

            Next

            ' Results clear once, however many selections were redirected.
            If lbCleared Then
                ClearResults()
            End If

        End Sub

        Private Sub Properties_ValueChanged(ByVal aiID As Integer)

            ' Only settings that change the spectra clear results and the base template; changes
            ' to UseLogScale, SelectedChart or TemplateKey leave both alone.
            Select Case CType(aiID, eProperty)
                Case eProperty.BandsPerOctave, eProperty.ConstantFreqInterval, eProperty.UseOctaveBands

                    ClearResults()
                    MyBase.ClearTemplate()

            End Select

        End Sub

#End Region 'Private Methods...

#Region "Properties..."
        Private _Filename As String

        ''' <summary>
        ''' Fixed to the PSD file name set in the constructor.
        ''' </summary>
        Public Overrides ReadOnly Property Filename As String
            Get
                Return _Filename
            End Get
        End Property

        ''' <summary>
        ''' These read-only properties are assigned once in the constructor and registered in the
        ''' base property collection there.
        ''' </summary>
        Public Overrides ReadOnly Property TemplateKey As LORDATIX.Properties.TGString
        Public ReadOnly Property UseOctaveBands As LORDATIX.Properties.TGBoolean
        Public ReadOnly Property BandsPerOctave As LORDATIX.Properties.TGInt32
        Public ReadOnly Property ConstantFreqInterval As LORDATIX.Properties.TGSingle
        Public ReadOnly Property UseLogScale As LORDATIX.Properties.TGBoolean
        Public ReadOnly Property SelectedChart As ChartType
        Public ReadOnly Property Results As System.Collections.Generic.Dictionary(Of String, Result)
        ''' <summary>
        ''' Readable by anyone but set only inside this class, by Analyze and ClearResults.
        ''' </summary>
        Public Property Analyzed() As Boolean
            Get
                Return Me.mbAnalyzed
            End Get
            Private Set(ByVal Value As Boolean)
                Me.mbAnalyzed = Value
            End Set
        End Property

#End Region 'Properties...

#Region "Data Structures..."

        ''' <summary>
        ''' These values are the property IDs passed to each property object and returned through
        ''' ValueChanged; they start at 1 and match the IDs in the AnalysisProperties section of
        ''' CreateTemplateXml.
        ''' </summary>
        Private Enum eProperty
            TemplateKey = 1
            UseOctaveBands
            BandsPerOctave
            ConstantFreqInterval
            UseLogScale
            SelectedChart
            'Enum values up this line are saved with the analysis.
            'Do not add any more enum values here.
        End Enum

#End Region 'Data Structures...

    End Class


End Namespace
