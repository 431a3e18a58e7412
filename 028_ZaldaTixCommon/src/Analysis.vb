' Holds the shared state and behaviour of an analysis: its selected profiles, the profile files
' they refer to, filter settings, validation messages and unit settings. It also lays out the
' histogram lots used by analysis results. Derived analyses supply loading, saving, validation and
' the TemplateKey. The base class uses that key to decide whether filter settings come from a
' stored template in Application.AnalysisTemplates or from its own FilterTemplate. SetUnitSystem
' is the only shown path that sets UnitInfo, so UnitInfo stays Nothing until that call.
' HistogramResults builds its lot bounds from HistogramInputs and keeps them in a property
' collection that switches unit systems as a whole.
Imports System.Collections.Generic
Imports System.Xml

''' <summary>
''' Base for analysis types: a derived class provides the template key and the load, save and
''' validate steps that the template helpers below rely on.
''' </summary>
Public MustInherit Class IAnalysis
#Region " Member Variables "

    Private msFilename as String
    ''' <summary>
    ''' Starts as AnalysisType(0) until a derived class sets the type; CheckTemplateExists and
    ''' SaveAsNewTemplate use it to find or create templates for this analysis type.
    ''' </summary>
    Private moAnalysisType as AnalysisType = New AnalysisType(0)
    Private moProperties  as LORDATIX.Properties.PropertyCollection
    Private moSelections as SelectedProfileCollection
    Private moValidationMessages as new List(Of ValidationMessage)
    ''' <summary>
    ''' Filter settings owned by the analysis itself. ApplyFilterTemplate uses them only while
    ''' TemplateKey is empty, and CheckTemplateExists and ClearTemplate replace this instance rather
    ''' than editing it.
    ''' </summary>
    Private moWavelengthFilterInputs as new LORDATIX.WavelengthFilterInputs
    Private moReady   as new Stack(Of Boolean)(New Boolean() {True})   'The peek of moReady is the current effective readiness state of the object.
    Private mbIsMetric  as Boolean
    Private moUnitInfo  as UnitInformation
    Private moFiles As LORDATIX.Profiles.FileCollection



#End Region
#Region " Events "

    Friend Event Changed()

#End Region
#Region " Constructor "

    ''' <summary>
    ''' The metric flag is passed straight to the new selection collection, while UnitInfo is not
    ''' set here and stays Nothing until SetUnitSystem runs.
    ''' </summary>
    Protected Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles as LORDATIX.Profiles.FileCollection)
      mbIsMetric = abUsingMetric
      ' The SetField overloads are chosen by argument type, so this line stores the file
      ' collection and the next stores the selection collection.
      SetField(aoFiles)
      SetField(new SelectedProfileCollection(abUsingMetric))
      moProperties = New LORDATIX.Properties.PropertyCollection
    End Sub

#End Region
#Region " Loading "

    Friend MustOverride Function LoadFromFile(ByVal aoAnalysisNode As System.Xml.XmlNode) As Boolean
    Friend MustOverride Function LoadFromPV2(ByVal aoAnalysisNode As XmlNode) As Boolean
    Public MustOverride Function LoadFromTemplate(ByVal aoUnitInfo As UnitInformation) As Boolean

#End Region
#Region " Saving and Validation "

    Friend MustOverride Function Save(ByVal aoAnalysisNode As XmlNode, ByVal abIsTemplate As Boolean) As Boolean
    Public MustOverride Function Validate() As Boolean

#End Region
#Region " Properties "

    Public MustOverride ReadOnly Property TemplateKey() As LORDATIX.Properties.TGString

    Protected ReadOnly Property Properties() as LORDATIX.Properties.PropertyCollection
      Get
        Return moProperties
      End Get
    End Property

    Public Property Filename() As String
      Get
        Return Me.msFilename
      End Get
      Protected Set(ByVal value As String)
        Me.msFilename = value
      End Set
    End Property

    Public ReadOnly Property FilterTemplate as LORDATIX.WavelengthFilterInputs
      Get
        Return moWavelengthFilterInputs
      End Get
    End Property

    Public Property AnalysisType() As AnalysisType
      Get
        Return moAnalysisType
      End Get
      Protected Set(ByVal value As AnalysisType)
        moAnalysisType = value
      End Set
    End Property

    Public ReadOnly Property SelectedProfiles() As SelectedProfileCollection
      Get
        Return moSelections
      End Get
    End Property
    Private Sub SetField(ByVal aoValue as SelectedProfileCollection)
      moSelections = aoValue
    End Sub

    Public ReadOnly Property SelectedTemplate As AnalysisTemplate
      Get
        ' Indexes the global template collection by the current key; the callers in this class
        ' reach it only after checking that the key is non-empty.
        Return Application.AnalysisTemplates(me.TemplateKey.GetValue)
      End Get
    End Property

    Public ReadOnly Property ValidationMessages() As System.Collections.Generic.IList(Of ValidationMessage)
      Get
        Return moValidationMessages
      End Get
    End Property

    ''' <summary>
    ''' Readiness is nested: setting False pushes a level and setting True pops one. After False,
    ''' False, True the object is still not ready, and a second True brings back the initial True.
    ''' Each True set must therefore match an earlier False set.
    ''' </summary>
    Protected Property Ready() as Boolean
      Get
        Return moReady.Peek
      End Get
      Set(ByVal abValue as Boolean)
        If abValue Then
          moReady.Pop()
        Else
          moReady.Push(False)
        End If
      End Set
    End Property

    Public Property UsingMetric() As Boolean
      Get
        Return mbIsMetric
      End Get
      Protected Set(ByVal value As Boolean)
        mbIsMetric = value
      End Set
    End Property

    Public ReadOnly Property UnitInfo() As UnitInformation
      Get
        Return moUnitInfo
      End Get
    End Property
    Private Sub SetField(ByVal aoValue As UnitInformation)
      moUnitInfo = aoValue
    End Sub

    Protected ReadOnly property Files() as LORDATIX.Profiles.FileCollection
      Get
        Return moFiles
      End Get
    End Property
    Private Sub SetField(ByVal aoValue as LORDATIX.Profiles.FileCollection)
      moFiles = aoValue
    End Sub
    ''' <summary>
    ''' Gives the same files as a read-only dictionary, the form that Expand and ProfileComparer
    ''' take.
    ''' </summary>
    Public ReadOnly Property FilesReadOnly() As System.Collections.Generic.IReadOnlyDictionary(Of String, LORDATIX.Profiles.File)
      Get
        Return moFiles.AsReadOnlyDictionary
      End Get
    End Property

#End Region
#Region " Methods "

    ''' <summary>
    ''' Records an error-level message tagged with the analysis type name; nothing is thrown, so the
    ''' caller must still return False itself.
    ''' </summary>
    Protected Sub AddValidationMessage(ByVal asMessage As String)
      moValidationMessages.Add(New ValidationMessage(Me.AnalysisType.ToString, asMessage, LORDATIX.EventLogger.eEventType.Error))
    End Sub

    ''' <summary>
    ''' Builds a range message from the property's own limits and unit. It joins the name, the
    ''' between text, the minimum, the and text, the maximum and the unit name, putting the unit's
    ''' spacing string between the parts.
    ''' </summary>
    Protected Sub AddValidationMessage(ByVal aoProperty As LORDATIX.Properties.TGSingle, ByVal asName As String)
      Dim msg as String = asName & DirectCast(aoProperty, LORDATIX.Properties.IPropertyNumeric).Unit.Space & My.Resources.Strings.ValidationBetween & DirectCast(aoProperty, LORDATIX.Properties.IPropertyNumeric).Unit.Space & aoProperty.RangeMinToString & DirectCast(aoProperty, LORDATIX.Properties.IPropertyNumeric).Unit.Space & My.Resources.Strings.ValidationAnd & DirectCast(aoProperty, LORDATIX.Properties.IPropertyNumeric).Unit.Space & aoProperty.RangeMaxToString & DirectCast(aoProperty, LORDATIX.Properties.IPropertyNumeric).Unit.ToString
      moValidationMessages.Add(New ValidationMessage(Me.AnalysisType.ToString, msg, LORDATIX.EventLogger.eEventType.Error))
    End Sub

    ''' <summary>
    ''' An empty TemplateKey means no stored template is in use, so the analysis's own filter
    ''' settings are copied into the selection; otherwise the selected template's settings are
    ''' copied.
    ''' </summary>
    Protected Sub ApplyFilterTemplate(ByVal aoSelection As SelectedProfile)
      If Me.TemplateKey.Length = 0 Then
        aoSelection.WavelengthFilterInputs.CopyValues(Me.FilterTemplate)
      Else
        aoSelection.WavelengthFilterInputs.CopyValues(Me.SelectedTemplate.FilterInputs)
      End If
    End Sub

    ''' <summary>
    ''' Drops a key that no longer matches any stored template and takes its filter settings from
    ''' the default template for this analysis type. The current settings are kept when that default
    ''' template has no filter inputs.
    ''' </summary>
    Protected Sub CheckTemplateExists()
      If Not Application.AnalysisTemplates.ContainsKey(Me.TemplateKey.GetValue) Then
        Me.TemplateKey.SetValue(String.Empty)
        Dim oFilterInputs as LORDATIX.WavelengthFilterInputs = Application.AnalysisTemplates.FindDefaultTemplate(moAnalysisType.GetValue).FilterInputs
        If oFilterInputs IsNot Nothing Then moWavelengthFilterInputs = New LORDATIX.WavelengthFilterInputs(oFilterInputs)
      End If
    End Sub

    ''' <summary>
    ''' Detaches the analysis from its template but keeps that template's filter settings as its
    ''' own, so later ApplyFilterTemplate calls give the same result. A Nothing argument means the
    ''' template is still in the collection and is reached through the key; otherwise the removed
    ''' template's settings are used. Nothing happens when no key is set.
    ''' </summary>
    Protected Friend Sub ClearTemplate(ByVal aoRemovedTemplate As AnalysisTemplate)
      If Me.TemplateKey.Length Then
        If aoRemovedTemplate Is Nothing Then
          If Me.SelectedTemplate.FilterInputs IsNot Nothing Then
            moWavelengthFilterInputs = New LORDATIX.WavelengthFilterInputs(Me.SelectedTemplate.FilterInputs)
          End If
        Else
          If aoRemovedTemplate.FilterInputs IsNot Nothing Then
            moWavelengthFilterInputs = New LORDATIX.WavelengthFilterInputs(aoRemovedTemplate.FilterInputs)
          End If
        End If
        Me.TemplateKey.SetValue(String.Empty)
      End If
    End Sub

    ''' <summary>
    ''' Creates a user template for this analysis type, marked neither original nor default, and
    ''' points TemplateKey at it. It then writes the analysis into the template's ANALYSIS node in
    ''' template mode and returns the new key.
    ''' </summary>
    Public Function SaveAsNewTemplate(ByVal asName As String) As String
      Dim oAnalysisTemplate As AnalysisTemplate = Application.AnalysisTemplates.Add(Me.AnalysisType.GetValue)
      oAnalysisTemplate.IsOriginal.SetValue(False)
      oAnalysisTemplate.IsDefault.SetValue(False)
      oAnalysisTemplate.Name.SetValue(asName)
      Me.TemplateKey.SetValue(oAnalysisTemplate.Key.GetValue)
      Me.Save(oAnalysisTemplate.XmlDocument.DocumentElement.SelectSingleNode(ZALDATIX_ELEMENTS.ANALYSIS), True)
      Return oAnalysisTemplate.Key.GetValue
    End Function

    ''' <summary>
    ''' Overwrites the ANALYSIS node of the template with this key, then saves the whole template
    ''' collection.
    ''' </summary>
    Public Sub SaveToExistingTemplate(ByVal asKey As String)
      Me.Save(Application.AnalysisTemplates(asKey).XmlDocument.DocumentElement.SelectSingleNode(ZALDATIX_ELEMENTS.ANALYSIS), True)
      Application.AnalysisTemplates.Save()
    End Sub

    ''' <summary>
    ''' Switches the properties, the selections and the metric flag together, then stores the unit
    ''' info; an override that skips this base call leaves all four unchanged.
    ''' </summary>
    Friend Overridable Sub SetUnitSystem(ByVal aoUnitInfo As UnitInformation)
      Properties.SetUnitSystem(aoUnitInfo.UsingMetric)
      SelectedProfiles.SetUnitSystem(aoUnitInfo.UsingMetric)
      UsingMetric = aoUnitInfo.UsingMetric
      SetField(aoUnitInfo)
    End Sub

    ''' <summary>
    ''' Stops at the first failing selection, so each call adds at most one filter message; an empty
    ''' selection collection gives True.
    ''' </summary>
    Protected Function ValidateSelectionsFilters() As Boolean
      Dim bValid as Boolean = True
      For Each oSelection as SelectedProfile In moSelections
        bValid = ValidateSelectionFilter(oSelection, oSelection.WavelengthFilterInputs)
        If Not bValid Then Exit For
      Next
      return bValid
    End Function

    ''' <summary>
    ''' Checks that the short cutoff of the selection's filter is not below a minimum derived from
    ''' its file's sample interval, both read in meters or feet according to UsingMetric. Band pass
    ''' and low pass use 2.316466 times the interval, the moving average types use twice the
    ''' interval, and any other filter type passes. Example: an interval of 0.5 with a moving
    ''' average short cutoff of 0.8 gives a minimum of 1.0, so the check fails.
    ''' </summary>
    Protected Function ValidateSelectionFilter(ByVal aoSelection As SelectedProfile, ByVal aoWavelengthFilterInputs as LORDATIX.WavelengthFilterInputs) As Boolean
      Dim bValid As Boolean = True

      Dim iUnit As LORDATIX.eUnit
      If Me.UsingMetric Then
        iUnit = LORDATIX.eUnit.LengthMeter
      Else
        iUnit = LORDATIX.eUnit.LengthFoot
      End If

      ' The selection's file key must be present in the file collection for this lookup.
      Dim fFileSampleInterval as single = moFiles(aoSelection.FileKey.GetValue).SampleInterval.GetValue(iUnit)

      Dim fMinCutoff As Single
      Select Case aoWavelengthFilterInputs.FilterType.GetValue
        Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.BandPass
          fMinCutoff = 2.316466F * fFileSampleInterval
          If aoWavelengthFilterInputs.BPShortCutoff.GetValue(iUnit) < fMinCutoff Then bValid = False
        Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.LowPass
          fMinCutoff = 2.316466F * fFileSampleInterval
          If aoWavelengthFilterInputs.LPShortCutoff.GetValue(iUnit) < fMinCutoff Then bValid = False
        Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandPass
          fMinCutoff = 2 * fFileSampleInterval
          If aoWavelengthFilterInputs.MABPShortCutoff.GetValue(iUnit) < fMinCutoff Then bValid = False
        Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverage
          fMinCutoff = 2 * fFileSampleInterval
          If aoWavelengthFilterInputs.MAShortCutoff.GetValue(iUnit) < fMinCutoff Then bValid = False
      End Select
      If Not bValid Then
        ' A non-integer minimum is rounded to two decimals through invariant-culture text, then
        ' raised by 0.01, so the shown value always clears the true minimum. For example, 2.316466
        ' × 0.25 = 0.5791 becomes 0.58 + 0.01 = 0.59, while 1.0 is left as it is and shown as
        ' 1.00.
        If fMinCutoff - CInt(fMinCutoff) <> 0 Then fMinCutoff = Single.Parse(fMinCutoff.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture) + 0.01F
        ' Using the invariant culture above keeps the parse independent of the user's decimal
        ' separator; only the displayed text uses the current culture.
        Dim sMinCutoff As String = fMinCutoff.ToString("F2", System.Globalization.CultureInfo.CurrentCulture)
        Dim sName As String = aoSelection.Expand(Files.AsReadOnlyDictionary).Title
        AddValidationMessage(String.Format(System.Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.AnalysisValidationFilter, sMinCutoff, LORDATIX.UnitConversion.Unit(iUnit).ToString(LORDATIX.eUnitFormat.Detailed), sName))
      End If
      Return bValid
    End Function

    ''' <summary>
    ''' Raises Changed; only listeners inside the assembly can handle it, because the event is
    ''' Friend.
    ''' </summary>
    Protected Sub OnChanged()
      RaiseEvent Changed()
    End Sub

#End Region

End Class

Partial Public NotInheritable Class HistogramResults
#Region " Member Variables "

''' <summary>
''' Holds every result value, so SetUnitSystem can switch all of them in one call.
''' </summary>
Private __Properties As LORDATIX.Properties.PropertyCollection

#End Region
#Region " Constructor "

  ''' <summary>
  ''' RN and TwoProfileRN results keep their bounds and statistic without units. Other index types
  ''' give the bounds dimensionless or count units, following the application options, and give the
  ''' statistic percent units. Distance and TotalDistanceBad use feet or meters from the project
  ''' setting and show no decimals.
  ''' </summary>
  Public Sub New(ByVal aiRQIndex As Analyses.RQ.RQIndexType.eRQType)
    __Properties = New LORDATIX.Properties.PropertyCollection
    __Properties.Add(eProperty.LowerBounds, "", LORDATIX.Properties.eDataType.SingleArray)
    __Properties.Add(eProperty.UpperBounds, "", LORDATIX.Properties.eDataType.SingleArray)
    __Properties.Add(eProperty.Statistic, "", LORDATIX.Properties.eDataType.SingleArray)
    __Properties.Add(eProperty.Distance, "", LORDATIX.Properties.eDataType.SingleArray)
    __Properties.Add(eProperty.TotalPercentBad, "", LORDATIX.Properties.eDataType.Single)
    __Properties.Add(eProperty.LowerBoundCapped, "", LORDATIX.Properties.eDataType.Boolean)
    __Properties.Add(eProperty.UpperBoundCapped, "", LORDATIX.Properties.eDataType.Boolean)
    __Properties.Add(eProperty.TotalDistanceBad, "", LORDATIX.Properties.eDataType.Single)
    Select Case aiRQIndex
      Case Analyses.RQ.RQIndexType.eRQType.RN
      Case Analyses.RQ.RQIndexType.eRQType.TwoProfileRN
      Case Else
        DirectCast(Me.LowerBounds, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(Application.Options.UseMetric, LORDATIX.eUnit.Dimensionless, LORDATIX.eUnit.Counts)
        DirectCast(Me.UpperBounds, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(Application.Options.UseMetric, LORDATIX.eUnit.Dimensionless, LORDATIX.eUnit.Counts)
        DirectCast(Me.Statistic, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(LORDATIX.eUnit.Percent)
    End Select
    DirectCast(Me.Distance, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(Application.Project.UsingMetric.GetValue, LORDATIX.eUnit.LengthFoot, LORDATIX.eUnit.LengthMeter)
    DirectCast(Me.Distance, LORDATIX.Properties.IPropertyNumeric).NumberDecimalDigits = 0

    DirectCast(Me.TotalDistanceBad, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(Application.Project.UsingMetric.GetValue, LORDATIX.eUnit.LengthFoot, LORDATIX.eUnit.LengthMeter)
    DirectCast(Me.TotalDistanceBad, LORDATIX.Properties.IPropertyNumeric).NumberDecimalDigits = 0
  End Sub

#End Region
#Region " Properties "

  Private Function Prop(ByVal e As eProperty) As LORDATIX.Properties.IProperty
    Return __Properties(e)
  End Function

  Public ReadOnly Property LowerBounds() As LORDATIX.Properties.TGSingleArray
    Get
      Return DirectCast(Prop(eProperty.LowerBounds), LORDATIX.Properties.TGSingleArray)
    End Get
  End Property

  Public ReadOnly Property UpperBounds() As LORDATIX.Properties.TGSingleArray
    Get
      Return DirectCast(Prop(eProperty.UpperBounds), LORDATIX.Properties.TGSingleArray)
    End Get
  End Property

  Public ReadOnly Property Statistic() As LORDATIX.Properties.TGSingleArray
    Get
      Return DirectCast(Prop(eProperty.Statistic), LORDATIX.Properties.TGSingleArray)
    End Get
  End Property

  Public ReadOnly Property Distance() As LORDATIX.Properties.TGSingleArray
    Get
      Return DirectCast(Prop(eProperty.Distance), LORDATIX.Properties.TGSingleArray)
    End Get
  End Property

  Public ReadOnly Property TotalPercentBad() As LORDATIX.Properties.TGSingle
    Get
      Return DirectCast(Prop(eProperty.TotalPercentBad), LORDATIX.Properties.TGSingle)
    End Get
  End Property

  Public ReadOnly Property TotalDistanceBad() As LORDATIX.Properties.TGSingle
    Get
      Return DirectCast(Prop(eProperty.TotalDistanceBad), LORDATIX.Properties.TGSingle)
    End Get
  End Property

  Public ReadOnly Property LowerBoundCapped() As LORDATIX.Properties.TGBoolean
    Get
      Return DirectCast(Prop(eProperty.LowerBoundCapped), LORDATIX.Properties.TGBoolean)
    End Get
  End Property

  Public ReadOnly Property UpperBoundCapped() As LORDATIX.Properties.TGBoolean
    Get
      Return DirectCast(Prop(eProperty.UpperBoundCapped), LORDATIX.Properties.TGBoolean)
    End Get
  End Property


#End Region
#Region " Methods "

  ''' <summary>
  ''' Splits the range from LowerBound to UpperBound into Interval-wide lots, plus one extra lot
  ''' below and one above. Example: bounds 0.5 and 3.0 with interval 1.0 give 2.5, which rounds up
  ''' to 3, and adding 2 makes 5 lots: 0–0.5, 0.5–1.5, 1.5–2.5, 2.5–3.0 (cut at the upper bound) and
  ''' 3.0–4.0.
  ''' </summary>
  Friend Sub CreateHistogramLots(ByVal aoData As HistogramInputs)
    Try
      Dim fRemainder As Single = (aoData.UpperBound.GetValue - aoData.LowerBound.GetValue) / aoData.Interval.GetValue
      Dim i As Integer
      Dim iNumLots As Integer = CInt(Math.Floor(fRemainder))
      ' A fractional remainder above 0.00001 adds a shorter last inner lot. Smaller remainders are
      ' treated as float noise, so no near-empty lot appears.
      If fRemainder - iNumLots > 0.00001 Then iNumLots += 1
      ' Adds the lot below LowerBound and the lot above UpperBound.
      iNumLots += 2
      LowerBounds.Resize(iNumLots, False)
      UpperBounds.Resize(iNumLots, False)
      Statistic.Resize(iNumLots, False)
      Distance.Resize(iNumLots, False)

      For i = 0 To iNumLots - 1
        If i = 0 Then
          LowerBounds.SetValue(0, i)
          UpperBounds.SetValue(aoData.LowerBound.GetValue, i)
        ElseIf i = 1 Then
          LowerBounds.SetValue(aoData.LowerBound.GetValue, i)
          ' When the range fits within one interval, lot 1 is also the last inner lot and ends at
          ' UpperBound.
          UpperBounds.SetValue(If(i = iNumLots - 2, aoData.UpperBound.GetValue, LowerBounds.GetValue(i) + aoData.Interval.GetValue), i)
        ElseIf i = iNumLots - 2 Then
          LowerBounds.SetValue(UpperBounds.GetValue(i - 1), i)
          UpperBounds.SetValue(aoData.UpperBound.GetValue, i)
        Else
          LowerBounds.SetValue(UpperBounds.GetValue(i - 1), i)
          UpperBounds.SetValue(LowerBounds.GetValue(i) + aoData.Interval.GetValue, i)
        End If
      Next

      LowerBoundCapped.SetValue(LowerBounds.GetValue(0) = 0)
      ' Only a statistic set up without units in the constructor can be capped, and only when the
      ' upper bound is exactly 5.0.
      If DirectCast(Statistic, LORDATIX.Properties.IProperty).HasUnits Then
        UpperBoundCapped.SetValue(False)
      Else
        UpperBoundCapped.SetValue(aoData.UpperBound.GetValue = 5.0F)
      End If
    Catch ex As Exception
      Application.EventLog.AddError(ex)
    End Try

  End Sub

  Friend Sub SetUnitSystem(ByVal abUsingMetric As Boolean)
    __Properties.SetUnitSystem(abUsingMetric)
  End Sub

#End Region
End Class
