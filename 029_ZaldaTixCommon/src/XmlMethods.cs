/*
 * Adds a named attribute with the given text to a node, creating it through the node's owning
 * document and appending it to the node's attributes.
 */
using System.Xml;

namespace ZaldaTix.Common
{
    public static class XmlMethods
    {
            public static void AddXMLAttribute(XmlNode aoNode, string asName, string asValue)
        {
            XmlAttribute oAttribute = aoNode.OwnerDocument.CreateAttribute(asName);
            oAttribute.InnerText = asValue;
            aoNode.Attributes.Append(oAttribute);
        }
    }
}
