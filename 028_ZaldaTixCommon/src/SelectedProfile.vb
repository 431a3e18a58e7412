' Represents one selected file, or one profile within a file, with an optional section key, a run
' number, a reference flag and its own filter settings. These are read from and written to XML,
' and the WAVELENGTH_FILTER child written by Save is the one the XML constructor reads back.
' Filter changes are passed up to the owning SelectedProfileCollection, so SetParent must be
' called before any filter value changes. Expand turns the stored keys into the actual file,
' section and profile objects.
Imports System.Xml

Partial Public NotInheritable Class SelectedProfile

#Region " Member Variables "

  Private moSelectionCollection As SelectedProfileCollection
  Private moProperties As New LORDATIX.Properties.PropertyCollection
  Private WithEvents moWavelengthFilterInputs As LORDATIX.WavelengthFilterInputs    'This is always instantiated.

#End Region
#Region " Constructors "

  ''' <summary>
  ''' Registers the five stored properties. Every other constructor runs this first, directly or
  ''' through a chain, so the typed accessors below find their entries.
  ''' </summary>
  Private Sub New()
    moProperties.Add(eProperty.FileKey, "File Key", LORDATIX.Properties.eDataType.[String])
    moProperties.Add(eProperty.ProfileKey, "Profile Key", LORDATIX.Properties.eDataType.[String])
    moProperties.Add(eProperty.SectionKey, "Section Key", LORDATIX.Properties.eDataType.[String])
    moProperties.Add(eProperty.RunNumber, "Run Number", LORDATIX.Properties.eDataType.Int32)
    moProperties.Add(eProperty.IsReference, "Is Reference", LORDATIX.Properties.eDataType.Boolean)
  End Sub

  Friend Sub New(ByVal aoNode As XmlNode)
    Me.New()
    ' A node with no attributes is passed through ConvertDataTypes before the values are loaded.
    If aoNode.Attributes.Count = 0 Then LORDATIX.Properties.XMLReader.ConvertDataTypes(aoNode)
    LORDATIX.Properties.XMLReader.LoadData(moProperties, aoNode)
    moWavelengthFilterInputs = New LORDATIX.WavelengthFilterInputs(aoNode.SelectSingleNode(ZALDATIX_ELEMENTS.WAVELENGTH_FILTER))
  End Sub

  ''' <summary>
  ''' An empty profile key makes this a whole-file selection, whose Key is just the file key.
  ''' </summary>
  Friend Sub New(ByVal aoFileKey As String)
    Me.New(aoFileKey, String.Empty)
  End Sub

  Public Sub New(ByVal asFileKey As String, ByVal asProfileKey As String)
    Me.New()
    FileKey.SetValue(asFileKey)
    ProfileKey.SetValue(asProfileKey)
    moWavelengthFilterInputs = New LORDATIX.WavelengthFilterInputs
  End Sub

#End Region
#Region " Properties "

  ''' <summary>
  ''' Whole-file selections use the file key alone, and profile selections join the file and profile
  ''' keys with UNDERSCORE. This keeps a file and each of its profiles apart.
  ''' </summary>
  Public ReadOnly Property Key() As String
    Get
      If ProfileKey.GetValue.Length = 0 Then
        Return FileKey.GetValue
      Else
        Return FileKey.GetValue & UNDERSCORE & ProfileKey.GetValue
      End If
    End Get
  End Property

  Private Function Prop(ByVal e As eProperty) As LORDATIX.Properties.IProperty
    Return moProperties(e)
  End Function

  ''' <summary>
  ''' Must be set before any filter value changes, because the filter change handler calls into this
  ''' collection.
  ''' </summary>
  Friend Sub SetParent(ByVal o As SelectedProfileCollection)
    moSelectionCollection = o
  End Sub

  Public ReadOnly Property FileKey() As LORDATIX.Properties.TGString
    Get
      Return DirectCast(Prop(eProperty.FileKey), LORDATIX.Properties.TGString)
    End Get
  End Property

  Public ReadOnly Property ProfileKey() As LORDATIX.Properties.TGString
    Get
      Return DirectCast(Prop(eProperty.ProfileKey), LORDATIX.Properties.TGString)
    End Get
  End Property

  Public ReadOnly Property SectionKey() As LORDATIX.Properties.TGString
    Get
      Return DirectCast(Prop(eProperty.SectionKey), LORDATIX.Properties.TGString)
    End Get
  End Property

  Public ReadOnly Property WavelengthFilterInputs As LORDATIX.WavelengthFilterInputs
    Get
      Return moWavelengthFilterInputs
    End Get
  End Property

  Public ReadOnly Property RunNumber() As LORDATIX.Properties.TGInt32
    Get
      Return DirectCast(Prop(eProperty.RunNumber), LORDATIX.Properties.TGInt32)
    End Get
  End Property

  Public ReadOnly Property IsReference() As LORDATIX.Properties.TGBoolean
    Get
      Return DirectCast(Prop(eProperty.IsReference), LORDATIX.Properties.TGBoolean)
    End Get
  End Property

  Private Sub moWavelengthFilterInputs_ValueChanged(ByVal aiPropertyID As Integer) Handles moWavelengthFilterInputs.ValueChanged
    moSelectionCollection.OnFilterValueChanged(aiPropertyID)
  End Sub

#End Region
#Region " Methods "

  ''' <summary>
  ''' Appends the selection as a child of the node; closing the writer is what commits the written
  ''' content into the node.
  ''' </summary>
  Friend Function Save(ByVal aoNode As XmlNode) As Boolean
    Dim oWriter As Xml.XmlWriter = aoNode.CreateNavigator.AppendChild
    Me.Save(oWriter)
    oWriter.Close()
    Return True
  End Function

  ''' <summary>
  ''' Writes a versioned SELECTION element that holds the properties and a nested WAVELENGTH_FILTER
  ''' element, the same child the XML constructor reads.
  ''' </summary>
  Friend Function Save(ByVal aoWriter As XmlWriter) As Boolean
    aoWriter.WriteStartElement(ZALDATIX_ELEMENTS.SELECTION)
    aoWriter.WriteAttributeString(CONSTANTS.ATTRIBUTE_VERSION, ZALDATIX_XML_VERSION)
    LORDATIX.Properties.XMLWriter.Write(moProperties, aoWriter)
    aoWriter.WriteStartElement(ZALDATIX_ELEMENTS.WAVELENGTH_FILTER)
    WavelengthFilterInputs.Save(aoWriter)
    aoWriter.WriteEndElement()
    aoWriter.WriteEndElement()
    Return True
  End Function

  ''' <summary>
  ''' Resolves the keys against the given files. Section and profile stay unset when their keys are
  ''' empty, and the file key must be present in the dictionary.
  ''' </summary>
  Public Function Expand(ByVal aoFiles As System.Collections.Generic.IReadOnlyDictionary(Of String, LORDATIX.Profiles.File)) As ExpandedSelection
    Dim oSelection As ExpandedSelection
    oSelection.File = aoFiles(FileKey.GetValue)
    If SectionKey.Length Then
      oSelection.Section = oSelection.File.Sections(SectionKey.GetValue)
    End If
    If ProfileKey.Length Then
      oSelection.Profile = oSelection.File.Profiles.Item(ProfileKey.GetValue)
    End If
    oSelection.WavelengthFilterInputs = Me.WavelengthFilterInputs
    Return oSelection
  End Function

#End Region

End Class
