/*
 * Reads values from an older property XML layout into LORDATIX property objects, and opens the
 * compressed files that hold that layout. Each property is a Property element whose iID attribute
 * holds the id. Its value sits in a vValue child, and for unit-bearing properties a unit name or
 * number sits in an iUnit child. Every ImportProperty overload builds the same XPath, selects that
 * element under the given node and writes into the passed property.
 */
using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Xml;
using System.Xml.XPath;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common;

public static class Zaldatix2Helpers
{
    /// <summary>
    /// Imports the boolean property.
    /// </summary>
    public static void ImportProperty(XmlNode aoNode, int aiID, TGBoolean aoProperty)
    {
        // Formatting under the invariant culture keeps the id in plain digits, so id 7 gives
        // Property[@iID=7].
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        // A missing Property or vValue element surfaces as a NullReferenceException rather than a
        // skipped value.
        var loXMLNode = aoNode.SelectSingleNode(exp);
        var node = loXMLNode.SelectSingleNode("vValue");

        // bool.Parse accepts True or False in any case, ignoring surrounding whitespace, and
        // throws on anything else.
        aoProperty.SetValue(bool.Parse(node!.InnerText));
    }

    /// <summary>
    /// Imports the single property.
    /// </summary>
    public static void ImportProperty(XmlNode aoNode, int aiID, TGSingle aoProperty)
    {
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        var loXMLNode = aoNode.SelectSingleNode(exp);
        var node = loXMLNode!.SelectSingleNode("vValue");

        // Unparsable text leaves the property's current value in place, yet the unit below is
        // still applied.
        if (float.TryParse(node!.InnerText, NumberStyles.Float, CultureInfo.InvariantCulture, out var value))
        {
            aoProperty.SetValue(value);
        }

        if (aoProperty.HasUnits)
        {
            // Enum.Parse accepts either an enum name or its numeric text, and throws if neither
            // matches.
            eUnit eUnit = (eUnit)Enum.Parse(typeof(eUnit), loXMLNode.SelectSingleNode("iUnit")!.InnerText);
            aoProperty.SetUnit(eUnit, false);
        }
    }

    /// <summary>
    /// Imports the single property.
    /// </summary>
    public static void ImportProperty(XPathNavigator aoNode, int aiID, TGSingle aoProperty)
    {
        // Same logic as the XmlNode overload, but over an XPathNavigator, reading Value instead of
        // InnerText.
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        var loXMLNode = aoNode.SelectSingleNode(exp);
        var node = loXMLNode!.SelectSingleNode("vValue");

        if (float.TryParse(node!.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out var value))
        {
            aoProperty.SetValue(value);
        }
        if (aoProperty.HasUnits)
        {
            eUnit eUnit = (eUnit)Enum.Parse(typeof(eUnit), loXMLNode.SelectSingleNode("iUnit")!.Value);
            aoProperty.SetUnit(eUnit, false);
        }
    }

    /// <summary>
    /// Imports the int property.
    /// </summary>
    public static void ImportProperty(XmlNode aoNode, int aiID, TGInt32 aoProperty)
    {
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        var loXMLNode = aoNode.SelectSingleNode(exp);
        var node = loXMLNode.SelectSingleNode("vValue");

        // Unlike the single-precision overloads, bad integer text throws here.
        aoProperty.SetValue(int.Parse(node!.InnerText, CultureInfo.InvariantCulture));
    }

    /// <summary>
    /// Imports the property.
    /// </summary>
    public static void ImportProperty(XmlNode aoNode, int aiID, TGString aoProperty)
    {
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        var loXMLNode = aoNode.SelectSingleNode(exp);
        var node = loXMLNode.SelectSingleNode("vValue");

        aoProperty.SetValue(node!.InnerText);
    }

    /// <summary>
    /// Imports the single array property.
    /// </summary>
    public static void ImportProperty(XmlNode aoNode, int aiID, TGSingleArray aoProperty)
    {
        string exp = FormattableStringFactory.Create("Property[@iID={0}]", aiID).ToString(CultureInfo.InvariantCulture);

        var loXMLNode = aoNode.SelectSingleNode(exp);
        var loNodes = loXMLNode!.SelectNodes("ArrayElement");

        // The array is first resized to the number of ArrayElement children, so zero children give
        // an empty array. Each element is then parsed with float.Parse, and any bad entry throws.
        aoProperty.Resize(loNodes!.Count, false);
        for (int liIndex = 0; liIndex < loNodes.Count; liIndex++)
        {
            aoProperty.SetValue(float.Parse(loNodes.Item(liIndex)!.SelectSingleNode(".")!.InnerText, CultureInfo.InvariantCulture), liIndex);
        }

        if (aoProperty.HasUnits)
        {
            eUnit eUnit = (eUnit)Enum.Parse(typeof(eUnit), loXMLNode.SelectSingleNode("iUnit")!.InnerText);
            aoProperty.SetUnit(eUnit, false);
        }
    }

    public static bool OpenFile(XmlDocument aoXML, string asFile)
    {
        // Returns true only when the whole XML loads; any failure, from opening the file through
        // parsing, is swallowed and reported as false.
        bool retVal = false;

        try
        {
            using (var sr = new FileStream(asFile, FileMode.Open, FileAccess.Read))
            {
                //The first six bytes of the file are skipped before the compressed data
                sr.Position = 6;
                // DeflateStream reads raw deflate data, so the bytes after the skipped ones must
                // carry no gzip or zlib framing.
                using (var gz = new DeflateStream(sr, CompressionMode.Decompress))
                {
                    using var xr = XmlReader.Create(gz, new XmlReaderSettings());
                    aoXML.Load(xr);
                }
            }

            retVal = true;
        }
        catch (Exception)
        {
        }

        return retVal;
    }
}
