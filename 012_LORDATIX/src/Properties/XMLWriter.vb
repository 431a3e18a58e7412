' Serialises a sequence of IProperty objects to XML in two ways. One overload streams new Property
' elements to an XmlWriter. The other rewrites the values inside an existing XML tree that already
' holds a Property element for each ID. Both branch on DataType and cast to the matching TG class
' to read the typed value. Numbers, colours and dates are always written with invariant
' formatting, so the text does not depend on the user's regional settings and can be read back the
' same way on any machine.
Option Explicit On
Option Strict On

Namespace Properties
''' <summary>
''' Holds only Shared methods; the private constructor below prevents any instance from being
''' created.
''' </summary>
Public NotInheritable Class XMLWriter

' This class cannot be instatiated.
    Private Sub New()
    End Sub
    '*** New

    Public Shared Sub Write(ByVal aoProperties As IEnumerable(Of IProperty), ByVal aoWriter As Xml.XmlWriter)
        ' Assigned only when a property reports HasUnits, so it is never read for unitless
        ' properties.
        Dim ioAccessor As IPropertyNumeric
        With aoWriter
            Dim ioProperty As IProperty
            ' Each property becomes one Property element with ID, Name, DataType and optional Unit
            ' attributes, followed by either a single Value child or an Array child holding one
            ' Item per element.
            For Each ioProperty In aoProperties
                ' Start element for this property.
                .WriteStartElement("Property")
                ' Write the ID.
                .WriteAttributeString("ID", ioProperty.ID.ToString(System.Globalization.CultureInfo.InvariantCulture))
                ' Write the name.
                .WriteAttributeString("Name", ioProperty.Name)
                ' Write the data type.
                .WriteAttributeString("DataType", CStr(CInt(ioProperty.DataType)))
                ' If the property has units, then write the unit of measure.
                If ioProperty.HasUnits = True Then
                    ' HasUnits = True is taken to mean the object also implements
                    ' IPropertyNumeric; if it does not, CType throws InvalidCastException and the
                    ' XmlWriter is left with an unclosed Property element.
                    ioAccessor = CType(ioProperty, IPropertyNumeric)
                    ' The unit enum is written as its integer value, not its name, so renaming
                    ' enum members does not change files but renumbering them does.
                    .WriteAttributeString("Unit", CStr(CInt(ioAccessor.Unit.ID)))
                End If
                ' Select type of property for writing to file because
                ' writing elements must be type specific.
                Select Case ioProperty.DataType

                    ' There is no Case Else, so a DataType not listed here still produces a
                    ' Property element with its attributes but no Value or Array child.
                    Case eDataType.DTBoolean
                        Dim ioBoolean As TGBoolean = CType(ioProperty, TGBoolean)
                        .WriteElementString("Value", ioBoolean.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    ' TGInheritedByte derives from TGByte, so one cast serves both the plain and
                    ' the inherited type; the DataType attribute written above is what tells them
                    ' apart in the file.
                    Case eDataType.DTByte, eDataType.DTInheritedByte
                        Dim ioByte As TGByte = CType(ioProperty, TGByte)
                        .WriteElementString("Value", ioByte.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    ' UpperBound is inclusive, so a bound of 2 writes three Item elements and a
                    ' bound below 0 writes an empty Array element.
                    Case eDataType.DTByteArray
                        Dim ioByteArray As TGByteArray = CType(ioProperty, TGByteArray)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioByteArray.UpperBound
                            .WriteElementString("Item", ioByteArray.GetValue(liIndex).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Next
                        .WriteEndElement()

                    ' ToArgb packs alpha, red, green and blue into one signed 32-bit integer, so
                    ' opaque white is written as -1.
                    Case eDataType.DTColor
                        Dim ioColor As TGColor = CType(ioProperty, TGColor)
                        .WriteElementString("Value", ioColor.GetValue().ToArgb().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    ' The "s" pattern gives yyyy-MM-ddTHH:mm:ss with no fractional seconds and no
                    ' offset; this overload writes the value as stored, without converting it to
                    ' UTC.
                    Case eDataType.DTDateTime
                        Dim ioDateTime As TGDateTime = CType(ioProperty, TGDateTime)
                        .WriteElementString("Value", ioDateTime.GetValue().ToString("s", System.Globalization.CultureInfo.InvariantCulture))

                    Case eDataType.DTDateTimeArray
                        Dim ioDateTimeArray As TGDateTimeArray = CType(ioProperty, TGDateTimeArray)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioDateTimeArray.UpperBound
                            .WriteElementString("Item", ioDateTimeArray.GetValue(liIndex).ToString("s", System.Globalization.CultureInfo.InvariantCulture))
                        Next
                        .WriteEndElement()

                    Case eDataType.DTDouble
                        Dim ioDouble As TGDouble = CType(ioProperty, TGDouble)
                        .WriteElementString("Value", ioDouble.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    Case eDataType.DTDoubleArray
                        Dim ioDoubleArray As TGDoubleArray = CType(ioProperty, TGDoubleArray)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioDoubleArray.UpperBound
                            .WriteElementString("Item", ioDoubleArray.GetValue(liIndex).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Next
                        .WriteEndElement()

                    Case eDataType.DTInt32, eDataType.DTInheritedInt32
                        Dim ioInt32 As TGInt32 = CType(ioProperty, TGInt32)
                        .WriteElementString("Value", ioInt32.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    Case eDataType.DTInt32Array
                        Dim ioInt32Array As TGInt32Array = CType(ioProperty, TGInt32Array)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioInt32Array.UpperBound
                            .WriteElementString("Item", ioInt32Array.GetValue(liIndex).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Next
                        .WriteEndElement()

                    Case eDataType.DTSingle
                        Dim ioSingle As TGSingle = CType(ioProperty, TGSingle)
                        .WriteElementString("Value", ioSingle.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture))

                    Case eDataType.DTSingleArray
                        Dim ioSingleArray As TGSingleArray = CType(ioProperty, TGSingleArray)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioSingleArray.UpperBound
                            .WriteElementString("Item", ioSingleArray.GetValue(liIndex).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Next
                        .WriteEndElement()

                    ' WriteElementString escapes characters such as < and &, so any string value
                    ' yields well-formed XML.
                    Case eDataType.DTString
                        Dim ioString As TGString = CType(ioProperty, TGString)
                        .WriteElementString("Value", ioString.GetValue())

                    Case eDataType.DTStringArray
                        Dim ioStringArray As TGStringArray = CType(ioProperty, TGStringArray)
                        .WriteStartElement("Array")
                        Dim liIndex As Integer
                        For liIndex = 0 To ioStringArray.UpperBound
                            .WriteElementString("Item", ioStringArray.GetValue(liIndex))
                        Next
                        .WriteEndElement()

                End Select
                ' END "Property" element
                .WriteEndElement()
            Next
        End With
    End Sub
    '*** Write

    Public Shared Sub Write(ByVal aoProperties As IEnumerable(Of IProperty), ByVal aoNode As Xml.XmlNode)

        ' This overload edits an existing tree under aoNode instead of writing new elements. It
        ' never adds or removes Property elements and does not touch the Name or DataType
        ' attributes. Only the current unit and the Value or Array content change.
        Dim ioNode As Xml.XmlNode
        Dim ioArrayElement As Xml.XmlNode
        Dim ioAccessor As IPropertyNumeric
        With aoNode
            Dim ioProperty As IProperty
            ' The XPath compares @ID numerically against the invariant-formatted ID, and only
            ' direct children of aoNode are searched. If no match exists, SelectSingleNode returns
            ' Nothing and the next member access throws.
            For Each ioProperty In aoProperties
                ' Get "Property" XmlElement.
                ioNode = .SelectSingleNode("Property[@ID=" & ioProperty.ID.ToString(System.Globalization.CultureInfo.InvariantCulture) & "]")
                ' If the property has units...
                If ioProperty.HasUnits = True Then
                    ' Write the unit of measure.
                    ioAccessor = CType(ioProperty, IPropertyNumeric)
                    ' The matched Property element must already contain a Units child with a
                    ' Current attribute; only that attribute's text is replaced.
                    ioNode.SelectSingleNode("Units/@Current").InnerText = CInt(ioAccessor.Unit.ID).ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
                ' Select type of property for writing to file because
                ' writing elements must be type specific.
                Select Case ioProperty.DataType

                    ' Each scalar case replaces only the text of the existing Value child, which
                    ' must already be present.
                    Case eDataType.DTBoolean
                        ' Get "Property/Value" XmlElement.
                        Dim ioBoolean As TGBoolean = CType(ioProperty, TGBoolean)
                        ioNode.SelectSingleNode("Value").InnerText = ioBoolean.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTByte, eDataType.DTInheritedByte
                        ' Get "Property/Value" XmlElement.
                        Dim ioByte As TGByte = CType(ioProperty, TGByte)
                        ioNode.SelectSingleNode("Value").InnerText = ioByte.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTByteArray
                        ' Get "Property/Array" XmlElement.
                        Dim ioByteArray As TGByteArray = CType(ioProperty, TGByteArray)
                        ' XmlNode.RemoveAll on an element removes its attributes as well as its
                        ' Item children, so any attribute on Array is lost here.
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        ' ioNode is reused to hold each new Item; this is harmless because the
                        ' loop over properties selects ioNode again on its next pass.
                        For liIndex = 0 To ioByteArray.UpperBound
                            ' Nodes must be created by the document they are inserted into, so
                            ' aoNode must be a node with an OwnerDocument; for an XmlDocument
                            ' itself that property is Nothing.
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            ' NumberFormatInfo.InvariantInfo formats integers the same way as
                            ' CultureInfo.InvariantCulture used in the other cases.
                            ioNode.InnerText = ioByteArray.GetValue(liIndex).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                    Case eDataType.DTColor
                        ' Get "Property/Value" XmlElement.
                        Dim ioColor As TGColor = CType(ioProperty, TGColor)
                        ioNode.SelectSingleNode("Value").InnerText = ioColor.GetValue().ToArgb().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTDateTime
                        ' Get "Property/Value" XmlElement.
                        Dim ioDateTime As TGDateTime = CType(ioProperty, TGDateTime)
                        Dim lodtValue As Date = ioDateTime.GetValue()
                        ' ToUniversalTime converts values whose Kind is Local or Unspecified from
                        ' local time and leaves Utc values unchanged, so the stored text is always
                        ' UTC.
                        lodtValue = lodtValue.ToUniversalTime
                        ioNode.SelectSingleNode("Value").InnerText = lodtValue.ToString("s", System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTDateTimeArray
                        ' Get "Property/Array" XmlElement.
                        Dim ioDateTimeArray As TGDateTimeArray = CType(ioProperty, TGDateTimeArray)
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        ' Each element is converted to UTC separately, the same way as the single
                        ' DateTime case above.
                        For liIndex = 0 To ioDateTimeArray.UpperBound
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            Dim lodtValue As Date = ioDateTimeArray.GetValue(liIndex)
                            lodtValue = lodtValue.ToUniversalTime
                            ioNode.InnerText = lodtValue.ToString("s", System.Globalization.CultureInfo.InvariantCulture)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                    Case eDataType.DTDouble
                        ' Get "Property/Value" XmlElement.
                        Dim ioDouble As TGDouble = CType(ioProperty, TGDouble)
                        ioNode.SelectSingleNode("Value").InnerText = ioDouble.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTDoubleArray
                        ' Get "Property/Array" XmlElement.
                        Dim ioDoubleArray As TGDoubleArray = CType(ioProperty, TGDoubleArray)
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        For liIndex = 0 To ioDoubleArray.UpperBound
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            ioNode.InnerText = ioDoubleArray.GetValue(liIndex).ToString(System.Globalization.CultureInfo.InvariantCulture)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                    Case eDataType.DTInt32, eDataType.DTInheritedInt32
                        ' Get "Property/Value" XmlElement.
                        Dim ioInt32 As TGInt32 = CType(ioProperty, TGInt32)
                        ioNode.SelectSingleNode("Value").InnerText = ioInt32.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTInt32Array
                        ' Get "Property/Array" XmlElement.
                        Dim ioInt32Array As TGInt32Array = CType(ioProperty, TGInt32Array)
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        For liIndex = 0 To ioInt32Array.UpperBound
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            ioNode.InnerText = ioInt32Array.GetValue(liIndex).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                    Case eDataType.DTSingle
                        ' Get "Property/Value" XmlElement.
                        Dim ioSingle As TGSingle = CType(ioProperty, TGSingle)
                        ioNode.SelectSingleNode("Value").InnerText = ioSingle.GetValue().ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case eDataType.DTSingleArray
                        ' Get "Property/Array" XmlElement.
                        Dim ioSingleArray As TGSingleArray = CType(ioProperty, TGSingleArray)
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        For liIndex = 0 To ioSingleArray.UpperBound
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            ioNode.InnerText = ioSingleArray.GetValue(liIndex).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                    Case eDataType.DTString
                        ' Get "Property/Value" XmlElement.
                        Dim ioString As TGString = CType(ioProperty, TGString)
                        ' Setting InnerText escapes markup characters, so the string is stored as
                        ' text and not parsed as XML.
                        ioNode.SelectSingleNode("Value").InnerText = ioString.GetValue()

                    Case eDataType.DTStringArray
                        ' Get "Property/Array" XmlElement.
                        Dim ioStringArray As TGStringArray = CType(ioProperty, TGStringArray)
                        ioArrayElement = ioNode.SelectSingleNode("Array")
                        ioArrayElement.RemoveAll()
                        ' Add new "Item" elements.
                        Dim liIndex As Integer
                        For liIndex = 0 To ioStringArray.UpperBound
                            ioNode = aoNode.OwnerDocument.CreateElement("Item")
                            ioNode.InnerText = ioStringArray.GetValue(liIndex)
                            ioArrayElement.AppendChild(ioNode)
                        Next
                        ' Free references.
                        ioArrayElement = Nothing

                End Select
            Next
        End With
    End Sub
    '*** Write

End Class
'*** XMLWriter
End Namespace
