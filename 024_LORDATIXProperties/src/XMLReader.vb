' Fills a PropertyCollection from XML, with parallel code for an XmlNode and for an XPathNavigator
' source. Load runs two passes over the parent's Property child elements: the first creates any
' missing properties from their ID, DataType and Name attributes, and the second finds each
' collection member's element by ID. It then parses that element's Value or Array/Item text, plus
' any unit settings, into the typed property. Collection-level loading keeps the collection's
' events off while values are set and calls OnLoaded once at the end. ConvertDataTypes rewrites
' DataType attributes that hold System.TypeCode numbers into another numbering, in place, on an
' XmlNode tree.
Imports System.Xml
Imports System.Xml.XPath

''' <summary>
''' Holds only shared members; the private constructor below keeps it from being instantiated.
''' </summary>
Public NotInheritable Class XMLReader

	Private Sub New()

	End Sub

	''' <summary>
	''' Structure must come first: LoadData walks only the properties already in the collection, so
	''' an element whose ID was never added would have its value ignored.
	''' </summary>
	Public Shared Sub Load(aoProperties As PropertyCollection, aoParentNode As XmlNode)
		LoadStructure(aoProperties, aoParentNode)
		LoadData(aoProperties, aoParentNode)
	End Sub
	''' <summary>
	''' Same two passes as the XmlNode overload, reading through XPath navigators instead of DOM
	''' nodes.
	''' </summary>
	Public Shared Sub Load(aoProperties As PropertyCollection, aoParentNode As XPathNavigator)
		LoadStructure(aoProperties, aoParentNode)
		LoadData(aoProperties, aoParentNode)
	End Sub

#Region "    Structure Loaders"
	''' <summary>
	''' Only direct Property children are read. Each needs ID, DataType and Name attributes, or
	''' SelectSingleNode returns Nothing and the read throws. When an ID is already in the
	''' collection, its existing name and type are kept. So with duplicate IDs, the first element in
	''' document order defines the property.
	''' </summary>
	Private Shared Sub LoadStructure(aoProperties As PropertyCollection, aoParentNode As XPathNavigator)
		Dim lnID As Integer
		Dim leDataType As eDataType

		For Each loNode As XPathNavigator In aoParentNode.Select("Property")
			lnID = CInt(loNode.SelectSingleNode("@ID").Value)
			If Not aoProperties.Contains(lnID) Then
				' The attribute's integer is cast straight to eDataType with no range check.
				leDataType = CType(CInt(loNode.SelectSingleNode("@DataType").Value), eDataType)
				aoProperties.Add(lnID, loNode.SelectSingleNode("@Name").Value, leDataType)
			End If
		Next
	End Sub
	''' <summary>
	''' XmlNode twin of the navigator version above, with the same duplicate-ID and
	''' required-attribute rules.
	''' </summary>
	Private Shared Sub LoadStructure(aoProperties As PropertyCollection, aoParentNode As XmlNode)
		Dim lnID As Integer
		Dim leDataType As eDataType

		For Each loNode As XmlNode In aoParentNode.SelectNodes("Property")
			lnID = CInt(loNode.SelectSingleNode("@ID").InnerText)
			If Not aoProperties.Contains(lnID) Then
				leDataType = CType(CInt(loNode.SelectSingleNode("@DataType").InnerText), eDataType)
				aoProperties.Add(lnID, loNode.SelectSingleNode("@Name").InnerText, leDataType)
			End If
		Next
	End Sub
#End Region

#Region "    Data Loaders"
	Public Shared Sub LoadData(aoProperties As PropertyCollection, aoNode As XPathNavigator)
		Dim loNode As XPathNavigator

		' Events stay off while values are set one by one, and OnLoaded runs once at the end,
		' even when a value fails to load.
		aoProperties.AllowEvents = False
		Try

		For Each loProperty As IProperty In aoProperties
			' The ID is formatted with the invariant culture so the XPath holds plain ASCII
			' digits. For ID 42 the query is Property[@ID=42], an XPath numeric comparison, so an
			' attribute written as "042" also matches. If several elements share an ID, the first
			' one is used.
			loNode = aoNode.SelectSingleNode("Property[@ID=" & loProperty.ID.ToString(Globalization.CultureInfo.InvariantCulture) & "]")
			' With no matching element, the property keeps whatever value it already had.
			If loNode IsNot Nothing Then _
				LoadData(loProperty, loNode)
		Next

		Finally
		aoProperties.AllowEvents = True
		aoProperties.OnLoaded()
		End Try
	End Sub
	Public Shared Sub LoadData(aoProperties As PropertyCollection, aoNode As XmlNode)
		Dim loNode As XmlNode
		Dim lnIndex As Integer

		' Event handling follows the navigator overload. If a parse throws, the loop stops there,
		' so properties after the failing one are left unchanged before the exception propagates.
		aoProperties.AllowEvents = False
		Try
		For Each loProperty As IProperty In aoProperties
			' lnIndex is shared by all loop iterations, so it is reset for each property.
			' Otherwise a second array property would start writing past its own array's end.
			lnIndex = -1
			loNode = aoNode.SelectSingleNode("Property[@ID=" & loProperty.ID.ToString(Globalization.CultureInfo.InvariantCulture) & "]")
			If loNode IsNot Nothing Then
				' Inherited variants share the handler of their plain type. Any data type without
				' a Case sets no value but still goes through the unit handling below.
				Select Case loProperty.DataType
					Case eDataType.DTBoolean
							DirectCast(loProperty, TGBoolean).SetValue(Boolean.Parse(loNode.SelectSingleNode("Value").InnerText))
					Case eDataType.DTByte, eDataType.DTInheritedByte
							DirectCast(loProperty, TGByte).SetValue(Byte.Parse(loNode.SelectSingleNode("Value").InnerText, Globalization.CultureInfo.InvariantCulture))
					Case eDataType.DTByteArray, eDataType.DTInheritedByteArray
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGByteArray = DirectCast(loProperty, TGByteArray)
						' VB arrays are declared by upper bound, so Count - 1 gives exactly Count
						' slots. For example, 3 items give bounds 0..2 and 0 items give an empty
						' array, which is still passed to SetValues.
						Dim loValues(loChildNodes.Count - 1) As Byte

						For Each loItemNode As XmlNode In loChildNodes
							' The index is incremented before use, so starting from -1 the first
							' item lands at index 0.
							lnIndex += 1
							loValues(lnIndex) = Byte.Parse(loItemNode.InnerText, Globalization.CultureInfo.InvariantCulture)
						Next
						loLoadProperty.SetValues(loValues)
					Case eDataType.DTColor
							DirectCast(loProperty, TGColor).SetValue(ColorUtils.GetKnownColor(CInt(loNode.SelectSingleNode("Value").InnerText)))
					Case eDataType.DTDateTime
							' Text must match the sortable "s" pattern exactly; fractional seconds
							' or a time-zone suffix make ParseExact throw.
							DirectCast(loProperty, TGDateTime).SetValue(DateTime.ParseExact(loNode.SelectSingleNode("Value").InnerText, "s", Globalization.CultureInfo.InvariantCulture))
					Case eDataType.DTDateTimeArray
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGDateTimeArray = DirectCast(loProperty, TGDateTimeArray)
						Dim laValues(loChildNodes.Count - 1) As DateTime

						For Each loItemNode As XmlNode In loChildNodes
							lnIndex += 1
							laValues(lnIndex) = DateTime.ParseExact(loItemNode.InnerText, "s", Globalization.CultureInfo.InvariantCulture)
						Next
						loLoadProperty.SetValues(laValues)
					Case eDataType.DTDouble
							DirectCast(loProperty, TGDouble).SetValue(Double.Parse(loNode.SelectSingleNode("Value").InnerText, Globalization.CultureInfo.InvariantCulture))
					Case eDataType.DTDoubleArray
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGDoubleArray = DirectCast(loProperty, TGDoubleArray)
						Dim laValues(loChildNodes.Count - 1) As Double

						For Each loItemNode As XmlNode In loChildNodes
							lnIndex += 1
							laValues(lnIndex) = Double.Parse(loItemNode.InnerText, Globalization.CultureInfo.InvariantCulture)
						Next
						loLoadProperty.SetValues(laValues)
					Case eDataType.DTInt32, eDataType.DTInheritedInt32
							DirectCast(loProperty, TGInt32).SetValue(Integer.Parse(loNode.SelectSingleNode("Value").InnerText, Globalization.CultureInfo.InvariantCulture))
					Case eDataType.DTInt32Array, eDataType.DTInheritedInt32Array
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGInt32Array = DirectCast(loProperty, TGInt32Array)
						Dim laValues(loChildNodes.Count - 1) As Integer

						For Each loItemNode As XmlNode In loChildNodes
							lnIndex += 1
							laValues(lnIndex) = Integer.Parse(loItemNode.InnerText, Globalization.CultureInfo.InvariantCulture)
						Next
						loLoadProperty.SetValues(laValues)
					Case eDataType.DTSingle
							DirectCast(loProperty, TGSingle).SetValue(Single.Parse(loNode.SelectSingleNode("Value").InnerText, Globalization.CultureInfo.InvariantCulture))
					Case eDataType.DTSingleArray
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGSingleArray = DirectCast(loProperty, TGSingleArray)
						Dim laValues(loChildNodes.Count - 1) As Single

						For Each loItemNode As XmlNode In loChildNodes
							lnIndex += 1
							laValues(lnIndex) = Single.Parse(loItemNode.InnerText, Globalization.CultureInfo.InvariantCulture)
						Next
						loLoadProperty.SetValues(laValues)
					Case eDataType.DTString
							DirectCast(loProperty, TGString).SetValue(loNode.SelectSingleNode("Value").InnerText)
					Case eDataType.DTStringArray
						Dim loChildNodes As XmlNodeList = loNode.SelectNodes("Array/Item")
						Dim loLoadProperty As TGStringArray = DirectCast(loProperty, TGStringArray)
						Dim laValues(loChildNodes.Count - 1) As String

						For Each loItemNode As XmlNode In loChildNodes
							lnIndex += 1
							laValues(lnIndex) = loItemNode.InnerText
						Next
						loLoadProperty.SetValues(laValues)
				End Select
				' Unit data is applied after the value, whatever the data type. Both forms cast to
				' IPropertyNumeric, so only properties implementing it may carry a Unit attribute
				' or a Units child. A lone @Unit sets just the current unit. Otherwise an optional
				' Units element supplies the current, USCS default and metric default units
				' together.
				If loNode.SelectSingleNode("@Unit") Is Nothing Then
						' Reusing loNode is harmless because the loop assigns it afresh for every
						' property.
						loNode = loNode.SelectSingleNode("Units")
						If loNode IsNot Nothing Then _
							DirectCast(loProperty, IPropertyNumeric).InitializeUnits(CType(CInt(loNode.SelectSingleNode("@Current").InnerText), LORDATIX.Units.eUnit), _
								CType(CInt(loNode.SelectSingleNode("@DefaultUSCS").InnerText), LORDATIX.Units.eUnit), CType(CInt(loNode.SelectSingleNode("@DefaultMetric").InnerText), LORDATIX.Units.eUnit))
					Else
						loNode = loNode.SelectSingleNode("@Unit")
						DirectCast(loProperty, IPropertyNumeric).SetUnit(CType(CInt(loNode.InnerText), LORDATIX.Units.eUnit), False)
				End If
			End If
		Next

		Finally
		aoProperties.AllowEvents = True
		aoProperties.OnLoaded()
		End Try
	End Sub
	''' <summary>
	''' Expects the property's own Property element, not its parent, and sets only this one
	''' property. It leaves the collection's events alone, so a direct caller gets no OnLoaded.
	''' </summary>
	Public Shared Sub LoadData(aProperty As IProperty, aNode As XPathNavigator)
		Dim lnIndex As Integer = -1

		Select Case aProperty.DataType
			Case eDataType.DTBoolean
					DirectCast(aProperty, TGBoolean).SetValue(Boolean.Parse(aNode.SelectSingleNode("Value").Value))
			Case eDataType.DTByte, eDataType.DTInheritedByte
					DirectCast(aProperty, TGByte).SetValue(Byte.Parse(aNode.SelectSingleNode("Value").Value, Globalization.CultureInfo.InvariantCulture))
			Case eDataType.DTByteArray, eDataType.DTInheritedByteArray
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGByteArray = DirectCast(aProperty, TGByteArray)
				' XPathNodeIterator.Count counts on a clone, so the For Each below still sees
				' every item. The sizing gives Count slots, as in the XmlNode version.
				Dim laValues(loChildNodes.Count - 1) As Byte

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = Byte.Parse(loItemNode.Value, Globalization.CultureInfo.InvariantCulture)
				Next
				loLoadProperty.SetValues(laValues)
			Case eDataType.DTColor
					DirectCast(aProperty, TGColor).SetValue(ColorUtils.GetKnownColor(CInt(aNode.SelectSingleNode("Value").Value)))
			Case eDataType.DTDateTime
					DirectCast(aProperty, TGDateTime).SetValue(DateTime.ParseExact(aNode.SelectSingleNode("Value").Value, "s", Globalization.CultureInfo.InvariantCulture))
			Case eDataType.DTDateTimeArray
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGDateTimeArray = DirectCast(aProperty, TGDateTimeArray)
				Dim laValues(loChildNodes.Count - 1) As DateTime

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = DateTime.ParseExact(loItemNode.Value, "s", Globalization.CultureInfo.InvariantCulture)
				Next
				loLoadProperty.SetValues(laValues)
			Case eDataType.DTDouble
					DirectCast(aProperty, TGDouble).SetValue(Double.Parse(aNode.SelectSingleNode("Value").Value, Globalization.CultureInfo.InvariantCulture))
			Case eDataType.DTDoubleArray
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGDoubleArray = DirectCast(aProperty, TGDoubleArray)
				Dim laValues(loChildNodes.Count - 1) As Double

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = Double.Parse(loItemNode.Value, Globalization.CultureInfo.InvariantCulture)
				Next
				loLoadProperty.SetValues(laValues)
			Case eDataType.DTInt32, eDataType.DTInheritedInt32
					DirectCast(aProperty, TGInt32).SetValue(Integer.Parse(aNode.SelectSingleNode("Value").Value, Globalization.CultureInfo.InvariantCulture))
			Case eDataType.DTInt32Array, eDataType.DTInheritedInt32Array
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGInt32Array = DirectCast(aProperty, TGInt32Array)
				Dim laValues(loChildNodes.Count - 1) As Integer

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = Integer.Parse(loItemNode.Value, Globalization.CultureInfo.InvariantCulture)
				Next
				loLoadProperty.SetValues(laValues)
			Case eDataType.DTSingle
					DirectCast(aProperty, TGSingle).SetValue(Single.Parse(aNode.SelectSingleNode("Value").Value, Globalization.CultureInfo.InvariantCulture))
			Case eDataType.DTSingleArray
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGSingleArray = DirectCast(aProperty, TGSingleArray)
				Dim laValues(loChildNodes.Count - 1) As Single

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = Single.Parse(loItemNode.Value, Globalization.CultureInfo.InvariantCulture)
				Next
				loLoadProperty.SetValues(laValues)
			Case eDataType.DTString
					DirectCast(aProperty, TGString).SetValue(aNode.SelectSingleNode("Value").Value)
			Case eDataType.DTStringArray
				Dim loChildNodes As XPathNodeIterator = aNode.Select("Array/Item")
				Dim loLoadProperty As TGStringArray = DirectCast(aProperty, TGStringArray)
				Dim laValues(loChildNodes.Count - 1) As String

				For Each loItemNode As XPathNavigator In loChildNodes
					lnIndex += 1
					laValues(lnIndex) = loItemNode.Value
				Next
				loLoadProperty.SetValues(laValues)
		End Select
		' Same rule as the XmlNode path: only IPropertyNumeric properties may have unit data, with
		' @Unit taking precedence over a Units child.
		If aNode.SelectSingleNode("@Unit") Is Nothing Then
				' Reassigning the ByVal parameter, as SelectSingleNode returns a new navigator,
				' leaves the caller's navigator where it was.
				aNode = aNode.SelectSingleNode("Units")
				If aNode IsNot Nothing Then _
					DirectCast(aProperty, IPropertyNumeric).InitializeUnits(CType(CInt(aNode.SelectSingleNode("@Current").Value), LORDATIX.Units.eUnit), _
						CType(CInt(aNode.SelectSingleNode("@DefaultUSCS").Value), LORDATIX.Units.eUnit), CType(CInt(aNode.SelectSingleNode("@DefaultMetric").Value), LORDATIX.Units.eUnit))
			Else
				aNode = aNode.SelectSingleNode("@Unit")
				DirectCast(aProperty, IPropertyNumeric).SetUnit(CType(CInt(aNode.Value), LORDATIX.Units.eUnit), False)
		End If
	End Sub
#End Region

#Region "    Converters"
	''' <summary>
	''' Works only on an editable DOM, and only on direct children that have a DataType attribute,
	''' whose value is read as a System.TypeCode. The new value depends also on whether the element
	''' has an Array child. Combinations without a mapping, such as Boolean or Object with an Array,
	''' are left unchanged. Because the rewrite is in place, it must run only once per document.
	''' </summary>
	Public Shared Sub ConvertDataTypes(aoParentNode As XmlNode)
		Dim lbHasDataArray As Boolean

		For Each loNode As XmlNode In aoParentNode.SelectNodes("*[@DataType]")
			lbHasDataArray = loNode.SelectSingleNode("Array") IsNot Nothing
			loNode = loNode.SelectSingleNode("@DataType")
			' Running twice corrupts values. Int32 is TypeCode 9, so a scalar becomes 3. A second
			' pass reads 3 as TypeCode.Boolean and turns it into 13.
			Select Case CType(CInt(loNode.InnerText), TypeCode)
				Case TypeCode.Boolean
						If Not lbHasDataArray Then _
							loNode.InnerText = CStr(13)
				Case TypeCode.Byte
						If lbHasDataArray Then
							loNode.InnerText = CStr(2)
						Else
							loNode.InnerText = CStr(1)
						End If
				Case TypeCode.DateTime
						If lbHasDataArray Then
							loNode.InnerText = CStr(12)
						Else
							loNode.InnerText = CStr(11)
						End If
				Case TypeCode.Double
						If lbHasDataArray Then
							loNode.InnerText = CStr(8)
						Else
							loNode.InnerText = CStr(7)
						End If
				Case TypeCode.Int32
						If lbHasDataArray Then
							loNode.InnerText = CStr(4)
						Else
							loNode.InnerText = CStr(3)
						End If
				Case TypeCode.Object
						If Not lbHasDataArray Then _
							loNode.InnerText = CStr(15)
				Case TypeCode.Single
						If lbHasDataArray Then
							loNode.InnerText = CStr(6)
						Else
							loNode.InnerText = CStr(5)
						End If
				Case TypeCode.String
						If lbHasDataArray Then
							loNode.InnerText = CStr(10)
						Else
							loNode.InnerText = CStr(9)
						End If
				Case Else
						' -1 is no TypeCode member, so it arrives here and is mapped only for
						' elements without an Array; other unknown codes stay as they are.
						If loNode.InnerText = "-1" Then
							If Not lbHasDataArray Then _
								loNode.InnerText = CStr(15)
						End If
			End Select
		Next
	End Sub
#End Region

End Class
