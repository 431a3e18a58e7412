''' <summary>
''' Wraps an analysis template stored as XML: the constructor loads the document, converts its data
''' types once, reads the root element into a property collection and, when present, the
''' FilterInputs node into wavelength filter inputs. Typed read-only properties expose entries of
''' that collection by key. Save writes the collection and filter inputs back into the same document
''' before saving it, so the document is the state shared between loading and saving.
''' </summary>
Public NotInheritable Class AnalysisTemplate

    Private moDoc As Xml.XmlDocument
    ''' <summary>
    ''' WithEvents lets the UnknownProperty handler supply typed property objects for keys the
    ''' collection cannot build itself.
    ''' </summary>
    Private WithEvents moProperties As LORDATIX.Properties.PropertyCollection
    Private moFilterInputs As LORDATIX.WavelengthFilterInputs

    Friend Sub New(ByVal aoStream As IO.Stream)
        moDoc = New System.Xml.XmlDocument
        moProperties = New LORDATIX.Properties.PropertyCollection
        moDoc.Load(aoStream)
        ' The stream is closed once the XML is in memory, whereas Save leaves its stream open.
        aoStream.Close()
        Dim loWavelengthFilterObjectNode As Xml.XmlNode = moDoc.DocumentElement.SelectSingleNode("FilterInputs")
        ' The DataTypesConverted attribute makes conversion run once: a document saved after
        ' conversion carries the attribute and skips this block on the next load.
        Dim lbWasConvertedToFilterInputs As Boolean = Not moDoc.DocumentElement.Attributes.GetNamedItem("DataTypesConverted") Is Nothing
        If Not lbWasConvertedToFilterInputs Then
            moDoc.DocumentElement.SetAttribute("DataTypesConverted", "True")
            LORDATIX.Properties.XMLReader.ConvertDataTypes(moDoc.DocumentElement)
            If Not loWavelengthFilterObjectNode Is Nothing Then
                LORDATIX.Properties.XMLReader.ConvertDataTypes(loWavelengthFilterObjectNode)
                LORDATIX.Utility.AddXMLAttribute(loWavelengthFilterObjectNode, "DataTypesConverted", "True")
            End If
        End If
        LORDATIX.Properties.XMLReader.Load(moProperties, moDoc.DocumentElement)
        If Not loWavelengthFilterObjectNode Is Nothing Then moFilterInputs = New LORDATIX.WavelengthFilterInputs(loWavelengthFilterObjectNode)
    End Sub

    ''' <summary>
    ''' These integer values are the keys in the property collection; GetProperty looks entries up
    ''' by them.
    ''' </summary>
    Private Enum eProperty
        Key = 1
        AnalysisType = 2
        IsOriginal = 3
        IsDefault = 4
        Name = 5
        Comments = 6
    End Enum

    ''' <exclude/>
    Friend Function GetAnalysisNode() As Xml.XmlNode

        Return moDoc.DocumentElement.SelectSingleNode("Analysis")

    End Function

    Private Function GetProperty(ByVal aiProperty As eProperty) As LORDATIX.Properties.IProperty
        Return moProperties(aiProperty)
    End Function

    Public ReadOnly Property IsDefault() As LORDATIX.Properties.TGBoolean
        Get
            Return GetProperty(eProperty.IsDefault)
        End Get
    End Property

    Public ReadOnly Property IsOriginal() As LORDATIX.Properties.TGBoolean
        Get
            Return GetProperty(eProperty.IsOriginal)
        End Get
    End Property

    Public ReadOnly Property Name() As LORDATIX.Properties.TGString
        Get
            Return GetProperty(eProperty.Name)
        End Get
    End Property

    Public ReadOnly Property Comments() As LORDATIX.Properties.TGString
        Get
            Return GetProperty(eProperty.Comments)
        End Get
    End Property

    Public ReadOnly Property AnalysisType() As AnalysisType
        Get
            Return GetProperty(eProperty.AnalysisType)
        End Get
    End Property

    Public ReadOnly Property Key() As LORDATIX.Properties.TGString
        Get
            Return GetProperty(eProperty.Key)
        End Get
    End Property

    ''' <exclude/>
    Friend ReadOnly Property XMLDocument() As Xml.XmlDocument
        Get
            Return moDoc
        End Get
    End Property

    Public ReadOnly Property FilterInputs() As LORDATIX.WavelengthFilterInputs
        Get
            Return moFilterInputs
        End Get
    End Property

    ''' <exclude/>
    Friend Overloads Sub Save(ByVal aoStream As IO.Stream)

        LORDATIX.Properties.XMLWriter.Write(moProperties, moDoc.DocumentElement)
        If Not moFilterInputs Is Nothing Then moFilterInputs.Save(moDoc.DocumentElement.SelectSingleNode("FilterInputs"))
        moDoc.Save(aoStream)

    End Sub

    ''' <summary>
    ''' For the AnalysisType key the handler hands back an AnalysisType instance so the AnalysisType
    ''' property returns that subtype; other unknown keys are left untouched.
    ''' </summary>
    Private Sub moProperties_UnknownProperty(ByRef aoProperty As LORDATIX.Properties.IProperty, ByVal aiKey As Integer) Handles moProperties.UnknownProperty

        Select Case CType(aiKey, eProperty)
            'only those which have sub classes need to be coded here
            Case eProperty.AnalysisType
                aoProperty = New AnalysisType(aiKey)
        End Select

    End Sub

End Class
