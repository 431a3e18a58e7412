' Saves property objects as XML in one of two ways: streaming new elements through an XmlWriter,
' or overwriting values inside an existing XmlNode tree. In the streaming path, the collection
' overload hands each property to the single-property overload. That overload writes one Property
' element with ID, Name, DataType and optional Unit attributes, plus a Value or Array child chosen
' by DataType. The DOM path instead finds each Property child by its ID and replaces the text of
' nodes that must already exist. Numbers and dates are formatted with the invariant culture, so
' the text does not depend on the machine's regional settings.
Imports LORDATIX.Common
Imports System.Xml
Imports System.Globalization

''' <summary>
''' Static functions for saving IPropertys to XML files
''' </summary>
Public NotInheritable Class XMLWriter

  ''' <summary>
  ''' The private constructor stops instances being created; every member is Shared.
  ''' </summary>
  Private Sub New()

  End Sub


  ''' <summary>
  ''' Save a collection of properties to an XML element using the passed <see cref="XmlWriter"/>.
  ''' </summary>
  ''' <param name="aoProperties">The property collection to save.</param>
  ''' <param name="aoWriter">XMLTextWriter to write to.</param>
  Public Shared Sub Write(ByVal aoProperties As IEnumerable(Of IProperty),
                          ByVal aoWriter As System.Xml.XmlWriter)
    ' Each property becomes its own sibling Property element, in enumeration order; an empty
    ' collection writes nothing, and any enclosing element must be opened and closed by the
    ' caller.
    For Each loProperty As IProperty In aoProperties
      Write(loProperty, aoWriter)
    Next

  End Sub

  ''' <summary>
  ''' Write an IProperty as a XML node to a XMLTextWriter
  ''' </summary>
  ''' <param name="aProperty"></param>
  ''' <param name="aoWriter"></param>
  Public Shared Sub Write(ByVal aProperty As IProperty, ByVal aoWriter As System.Xml.XmlWriter)
    ' Only assigned when the property reports units.
    Dim loNumericProperty As IPropertyNumeric

    ' This element stays open while the attributes and the value child are written and is closed
    ' at the end of the method; attributes must come before any child element or the writer
    ' rejects them.
    aoWriter.WriteStartElement("Property")
    aoWriter.WriteAttributeString("ID", aProperty.ID.ToString(CultureInfo.InvariantCulture))
    aoWriter.WriteAttributeString("Name", aProperty.Name)
    ' DataType is saved as the enum's integer value, so DTDouble writes "7" and DTBoolean writes
    ' "13".
    aoWriter.WriteAttributeString("DataType", CStr(CInt(aProperty.DataType)))

    ' If this is a numeric property save the current unit id to use when 
    ' MetricType.automatic is set.
    If aProperty.HasUnits Then
      ' Determine the appropriate unit index to save with the property
      ' from the current unit system.
      loNumericProperty = CType(aProperty, IPropertyNumeric)
      ' A property whose HasUnits is True must also implement IPropertyNumeric, or CType throws
      ' InvalidCastException; the unit ID is cast to Integer so the attribute holds a plain
      ' number.
      aoWriter.WriteAttributeString("Unit", CStr(CInt(loNumericProperty.Unit.ID)))
    End If

    ' Each case casts to the concrete class for that DataType, and a mismatch throws
    ' InvalidCastException; DataType values with no case here leave the element with attributes
    ' only.
    Select Case aProperty.DataType
      Case eDataType.DTBoolean
        Dim loBooleanProperty As TGBoolean = CType(aProperty, TGBoolean)
        ' Boolean text is "True" or "False".
        aoWriter.WriteElementString("Value", loBooleanProperty.GetValue().ToString(CultureInfo.InvariantCulture))

      ' Both the plain and the inherited byte types are read through a TGByte cast, so the
      ' inherited type must be castable to TGByte.
      Case eDataType.DTByte, eDataType.DTInheritedByte  ' TGByte and TGInheritedByte
        Dim loByteProperty As TGByte = CType(aProperty, TGByte)
        aoWriter.WriteElementString("Value", loByteProperty.GetValue().ToString(CultureInfo.InvariantCulture))

      Case eDataType.DTByteArray ' TGByteArray
        Dim loByteArrayProperty As TGByteArray = CType(aProperty, TGByteArray)
        ' Arrays become an Array element holding one Item per index from 0 to UpperBound
        ' inclusive; an UpperBound of -1 leaves an empty Array element.
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loByteArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loByteArrayProperty.GetValue(liIndex).ToString(CultureInfo.InvariantCulture))
        Next

        aoWriter.WriteEndElement()

      Case eDataType.DTColor ' TGColor
        ' Color is stored as an Int32
        Dim loColorProperty As TGColor = CType(aProperty, TGColor)
        ' ToArgb packs alpha, red, green and blue into one signed Int32, so any colour with full
        ' alpha comes out negative; opaque white, for example, is -1.
        aoWriter.WriteElementString("Value", loColorProperty.GetValue().ToArgb().ToString(CultureInfo.InvariantCulture))

      Case eDataType.DTDateTime ' TGDateTime
        Dim loDateTimeProperty As TGDateTime = CType(aProperty, TGDateTime)
        ' The "s" pattern gives yyyy-MM-ddTHH:mm:ss, dropping fractions of a second and any time
        ' zone; the value is written as held, with no UTC conversion.
        aoWriter.WriteElementString("Value", loDateTimeProperty.GetValue().ToString("s", CultureInfo.InvariantCulture))

      Case eDataType.DTDateTimeArray ' TGDateTimeArray
        Dim loDateTimeArrayProperty As TGDateTimeArray = CType(aProperty, TGDateTimeArray)
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loDateTimeArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loDateTimeArrayProperty.GetValue(liIndex).ToString("s", CultureInfo.InvariantCulture))
        Next

        aoWriter.WriteEndElement()

      Case eDataType.DTDouble ' TGDouble
        Dim loDoubleProperty As TGDouble = CType(aProperty, TGDouble)
        ' The invariant culture always uses "." as the decimal separator, so 1.5 is written as
        ' "1.5" even where the current culture would use a comma.
        aoWriter.WriteElementString("Value", loDoubleProperty.GetValue().ToString(CultureInfo.InvariantCulture))

      Case eDataType.DTDoubleArray ' TGDoubleArray
        Dim loDoubleArrayProperty As TGDoubleArray = CType(aProperty, TGDoubleArray)
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loDoubleArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loDoubleArrayProperty.GetValue(liIndex).ToString(CultureInfo.InvariantCulture))
        Next

        aoWriter.WriteEndElement()

      Case eDataType.DTInt32, eDataType.DTInheritedInt32 ' TGInt32 and TGInheritedInt32
        Dim loInt32Property As TGInt32 = CType(aProperty, TGInt32)
        aoWriter.WriteElementString("Value", loInt32Property.GetValue().ToString(CultureInfo.InvariantCulture))

      Case eDataType.DTInt32Array ' TGInt32Array
        Dim loInt32ArrayProperty As TGInt32Array = CType(aProperty, TGInt32Array)
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loInt32ArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loInt32ArrayProperty.GetValue(liIndex).ToString(CultureInfo.InvariantCulture))
        Next

        aoWriter.WriteEndElement()

      Case eDataType.DTSingle ' TGSingle
        Dim loSingleProperty As TGSingle = CType(aProperty, TGSingle)
        aoWriter.WriteElementString("Value", loSingleProperty.GetValue().ToString(CultureInfo.InvariantCulture))

      Case eDataType.DTSingleArray ' TGSingleArray
        Dim loSingleArrayProperty As TGSingleArray = CType(aProperty, TGSingleArray)
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loSingleArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loSingleArrayProperty.GetValue(liIndex).ToString(CultureInfo.InvariantCulture))
        Next

        aoWriter.WriteEndElement()

      Case eDataType.DTString ' TGString
        Dim loStringProperty As TGString = CType(aProperty, TGString)
        ' The string goes in unchanged; the XmlWriter escapes characters such as "<" and "&".
        aoWriter.WriteElementString("Value", loStringProperty.GetValue())

      Case eDataType.DTStringArray ' TGStringArray
        Dim loStringArrayProperty As TGStringArray = CType(aProperty, TGStringArray)
        aoWriter.WriteStartElement("Array")

        For liIndex As Integer = 0 To loStringArrayProperty.UpperBound
          aoWriter.WriteElementString("Item", loStringArrayProperty.GetValue(liIndex))
        Next

        aoWriter.WriteEndElement()

      ' An Undefined property produces a Property element with its attributes and no value child.
      Case eDataType.Undefined  ' nothing to write, the property is empty except for the ID.
    End Select

    ' Closes the Property element opened at the top of the method.
    aoWriter.WriteEndElement()
  End Sub

  ''' <summary>
  ''' Updates an existing XML tree in place and creates no Property elements, so every property in
  ''' the collection must already have a matching Property child under aoNode.
  ''' </summary>
  Public Shared Sub Write(ByVal aoProperties As IEnumerable(Of IProperty),
                        ByVal aoNode As XmlNode)
    Dim loNumericProperty As IPropertyNumeric
    Dim loPropertyNode As XmlNode
    Dim loItem As XmlElement

    With aoNode
      For Each loProperty As IProperty In aoProperties
        ' XPath selects the child Property whose ID attribute equals this property's ID; for ID 42
        ' the query is "Property[@ID=42]". If no match exists, loPropertyNode is Nothing and the
        ' next member access throws NullReferenceException.
        loPropertyNode = .SelectSingleNode("Property[@ID=" & loProperty.ID.ToString(CultureInfo.InvariantCulture) & "]")

        If loProperty.HasUnits Then
          loNumericProperty = CType(loProperty, IPropertyNumeric)
          ' This path stores the unit in a Units/@Current attribute that must already exist,
          ' whereas the streaming path writes a Unit attribute.
          loPropertyNode.SelectSingleNode("Units/@Current").InnerText = CInt(loNumericProperty.Unit.ID).ToString(CultureInfo.InvariantCulture)
        End If

        ' Scalar cases only replace the InnerText of an existing Value child; they never create
        ' one.
        Select Case loProperty.DataType
          Case eDataType.DTBoolean ' TGBoolean
            Dim loBooleanProperty As TGBoolean = CType(loProperty, TGBoolean)
            loPropertyNode.SelectSingleNode("Value").InnerText = loBooleanProperty.GetValue().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTByte, eDataType.DTInheritedByte ' TGByte and TGInheritedByte
            Dim loByteProperty As TGByte = CType(loProperty, TGByte)
            loPropertyNode.SelectSingleNode("Value").InnerText = loByteProperty.GetValue().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTByteArray
            Dim loByteArrayProperty As TGByteArray = CType(loProperty, TGByteArray)

            With loPropertyNode.SelectSingleNode("Array")
              ' RemoveAll on an XmlNode clears both the children and the attributes of Array, so
              ' after the loop it holds exactly UpperBound + 1 Item elements.
              .RemoveAll()

              For liIndex As Integer = 0 To loByteArrayProperty.UpperBound
                ' New elements must come from the document that owns aoNode; appending an element
                ' created by a different XmlDocument throws.
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                ' NumberFormatInfo.InvariantInfo formats numbers the same way as the invariant
                ' culture used elsewhere in this class.
                loItem.InnerText = loByteArrayProperty.GetValue(liIndex).ToString(NumberFormatInfo.InvariantInfo)
                .AppendChild(loItem)
              Next
            End With

          Case eDataType.DTColor ' TGColor
            Dim loColorProperty As TGColor = CType(loProperty, TGColor)
            loPropertyNode.SelectSingleNode("Value").InnerText = loColorProperty.GetValue().ToArgb().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTDateTime ' TGDateTime
            Dim loDateTimeProperty As TGDateTime = CType(loProperty, TGDateTime)
            Dim ldDate As DateTime

            ldDate = loDateTimeProperty.GetValue()
            ' ToUniversalTime treats a Local or Unspecified value as local time and shifts it by
            ' the local offset, so 12:00 at UTC+2 is stored as 10:00; a value already marked Utc
            ' is unchanged.
            ldDate = ldDate.ToUniversalTime
            loPropertyNode.SelectSingleNode("Value").InnerText = ldDate.ToString("s", CultureInfo.InvariantCulture)

          Case eDataType.DTDateTimeArray
            Dim loDateTimeArrayProperty As TGDateTimeArray = CType(loProperty, TGDateTimeArray)
            Dim ldDate As DateTime

            With loPropertyNode.SelectSingleNode("Array")
              .RemoveAll()

              For liIndex As Integer = 0 To loDateTimeArrayProperty.UpperBound
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                ldDate = loDateTimeArrayProperty.GetValue(liIndex)
                ' Each item is converted to UTC before formatting, as in the single-date case.
                ldDate = ldDate.ToUniversalTime
                loItem.InnerText = ldDate.ToString("s", CultureInfo.InvariantCulture)
                .AppendChild(loItem)
              Next
            End With

          Case eDataType.DTDouble ' TGDouble
            Dim loDoubleProperty As TGDouble = CType(loProperty, TGDouble)
            loPropertyNode.SelectSingleNode("Value").InnerText = loDoubleProperty.GetValue().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTDoubleArray
            Dim loDoubleArrayProperty As TGDoubleArray = CType(loProperty, TGDoubleArray)

            With loPropertyNode.SelectSingleNode("Array")
              .RemoveAll()

              For liIndex As Integer = 0 To loDoubleArrayProperty.UpperBound
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                loItem.InnerText = loDoubleArrayProperty.GetValue(liIndex).ToString(NumberFormatInfo.InvariantInfo)
                .AppendChild(loItem)
              Next
            End With

          Case eDataType.DTInt32, eDataType.DTInheritedInt32 ' TGInt32 and TGInheritedInt32
            Dim loInt32Property As TGInt32 = CType(loProperty, TGInt32)
            loPropertyNode.SelectSingleNode("Value").InnerText = loInt32Property.GetValue().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTInt32Array
            Dim loInt32ArrayProperty As TGInt32Array = CType(loProperty, TGInt32Array)

            With loPropertyNode.SelectSingleNode("Array")
              .RemoveAll()

              For liIndex As Integer = 0 To loInt32ArrayProperty.UpperBound
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                loItem.InnerText = loInt32ArrayProperty.GetValue(liIndex).ToString(NumberFormatInfo.InvariantInfo)
                .AppendChild(loItem)
              Next
            End With

          Case eDataType.DTSingle ' TGSingle
            Dim loSingleProperty As TGSingle = CType(loProperty, TGSingle)
            loPropertyNode.SelectSingleNode("Value").InnerText = loSingleProperty.GetValue().ToString(CultureInfo.InvariantCulture)

          Case eDataType.DTSingleArray
            Dim loSingleArrayProperty As TGSingleArray = CType(loProperty, TGSingleArray)

            With loPropertyNode.SelectSingleNode("Array")
              .RemoveAll()

              For liIndex As Integer = 0 To loSingleArrayProperty.UpperBound
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                loItem.InnerText = loSingleArrayProperty.GetValue(liIndex).ToString(NumberFormatInfo.InvariantInfo)
                .AppendChild(loItem)
              Next
            End With

          Case eDataType.DTString ' TGString
            Dim loStringProperty As TGString = CType(loProperty, TGString)
            ' The InnerText setter escapes markup characters, so the string is stored as text
            ' rather than parsed as XML.
            loPropertyNode.SelectSingleNode("Value").InnerText = loStringProperty.GetValue()

          Case eDataType.DTStringArray
            Dim loStringArrayProperty As TGStringArray = CType(loProperty, TGStringArray)

            With loPropertyNode.SelectSingleNode("Array")
              .RemoveAll()

              For liIndex As Integer = 0 To loStringArrayProperty.UpperBound
                loItem = aoNode.OwnerDocument.CreateElement("Item")
                loItem.InnerText = loStringArrayProperty.GetValue(liIndex)
                .AppendChild(loItem)
              Next
            End With

          ' An Undefined property leaves its node untouched apart from any unit update above.
          Case eDataType.Undefined  ' nothing to write, the property is empty.
        End Select
      Next
    End With
  End Sub

End Class
