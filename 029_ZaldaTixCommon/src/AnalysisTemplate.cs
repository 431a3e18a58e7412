/*
 * Wraps an XML analysis template and exposes its key, analysis type, default and original flags,
 * name and comments as typed properties gathered in one property collection. The constructor
 * registers each property under a fixed numeric ID. It then upgrades a document that has no
 * Version attribute to version 2, loads the property values from the root element, and reads the
 * optional WavelengthFilterInputs child. Save reverses this: it writes the properties back into
 * the same root element, saves the filter inputs into that child, and then writes the whole
 * document to the stream.
 */
using System.IO;
using System.Xml;
using LORDATIX.Properties;

namespace ZaldaTix.Common;

public sealed class AnalysisTemplate
{
    #region Enums (1)

    /// <summary>
    /// These numeric IDs are the ones under which each property is registered, and the XML reader
    /// and writer match stored data to properties by them.
    /// </summary>
    private enum eProperty
    {
        // Note: Don't change the values since that may screw up reading previous versions.
        Key = 1,
        AnalysisType = 2,
        IsOriginal = 3,
        IsDefault = 4,
        Name = 5,
        Comments = 6
    }

    #endregion Enums

    #region Properties (10)

    private PropertyCollection Properties { get; }
    public XmlNode AnalysisNode => XMLDocument.DocumentElement!.SelectSingleNode("AnalysisProperties")!;
    // Public Properties (8) 

    public TGString Key { get; }

    public AnalysisType AnalysisType { get; }

    public TGBoolean IsDefault { get; }

    public TGBoolean IsOriginal { get; }

    public TGString Name { get; }

    public TGString Comments { get; }
    private XmlDocument XMLDocument { get; }

    public WavelengthFilterInputs? FilterInputs { get; }

    #endregion Properties

    #region Constructors (1)

    public AnalysisTemplate(XmlDocument xmlDocument)
    {
        Properties = new PropertyCollection();

        Key = new TGString((int)eProperty.Key, "Key");
        Properties.Add(Key);
        AnalysisType = new AnalysisType(eAnalysisType.None, (int)eProperty.AnalysisType, "AnalysisType");
        Properties.Add(AnalysisType);
        IsDefault = new TGBoolean((int)eProperty.IsDefault, "IsDefault");
        Properties.Add(IsDefault);
        IsOriginal = new TGBoolean((int)eProperty.IsOriginal, "IsOriginal");
        Properties.Add(IsOriginal);
        Name = new TGString((int)eProperty.Name, "Name");
        Properties.Add(Name);
        Comments = new TGString((int)eProperty.Comments, "Comments");
        Properties.Add(Comments);

        XMLDocument = xmlDocument;
        var filterNode = XMLDocument.DocumentElement!.SelectSingleNode("WavelengthFilterInputs");
        // A root without a Version attribute is treated as an older document. It is stamped
        // version 2 and its data types are converted, and the filter node likewise, all before any
        // values are loaded.
        if (XMLDocument.DocumentElement.Attributes.GetNamedItem("Version") == null)
        {
            // Upgrade
            XMLDocument.DocumentElement.SetAttribute("Version", "2");
            LORDATIX.Properties.XMLReader.ConvertDataTypes(XMLDocument.DocumentElement);
            if (filterNode != null)
            {
                LORDATIX.Properties.XMLReader.ConvertDataTypes(filterNode);
                XmlMethods.AddXMLAttribute(filterNode, "Version", "2");
            }
        }

        LORDATIX.Properties.XMLReader.LoadData(Properties, XMLDocument.DocumentElement);
        if (filterNode != null)
        {
            FilterInputs = new WavelengthFilterInputs();
            FilterInputs.Read(filterNode);
        }
    }

    #endregion Constructors

    #region Methods (1)

    // Public Methods (1) 

    public void Save(Stream aoStream)
    {
        // Write in case some of the properties are version specific
        LORDATIX.Properties.XMLWriter.Write(Properties, XMLDocument.DocumentElement!);

        // The child node is looked up again here. If FilterInputs is null because the node was
        // absent at load time, nothing is saved into it.
        var filterNode = XMLDocument.DocumentElement!.SelectSingleNode("WavelengthFilterInputs");
        FilterInputs?.Save(filterNode);
        XMLDocument.Save(aoStream);
    }

    #endregion Methods
}
