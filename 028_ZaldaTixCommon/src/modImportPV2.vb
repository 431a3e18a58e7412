' Reads compressed PV2 project files into an XmlDocument and upgrades their XML in place from
' older schema versions toward the layout of the PV2Project.xml resource. It also copies stored
' values into typed property objects. OpenPV2File skips a 6-byte header and inflates the rest
' before parsing. UpdatePV2Project and UpdatePV2Template read a version number from the target,
' then run every upgrade step whose threshold is above it in ascending order, importing missing
' nodes from the template. The ImportPV2Property overloads find a Property element by its iID
' attribute and push its vValue, plus its unit when the object has units, into the given object;
' unlike the others they catch nothing.
#Region " Imports "

Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Imports LORDATIX.Globals
Imports LORDATIX.Properties

#End Region ' Imports

Friend Module modImportPV2

#Region " Subs "

	''' <summary>
	''' Reads the Boolean in the vValue child of the Property whose iID equals aiID; a missing
	''' Property or vValue element yields Nothing and then a NullReferenceException that reaches the
	''' caller.
	''' </summary>
	Public Sub ImportPV2Property(ByVal aoNode As XmlNode, ByVal aiID As Integer, ByVal aoProperty As TGBoolean)

		Dim oNode As XmlNode

		' Invariant formatting keeps the XPath literal as plain digits, e.g. aiID 7 gives
		' Property[@iID=7].
		oNode = aoNode.SelectSingleNode("Property[@iID=" & aiID.ToString(CultureInfo.InvariantCulture) & "]")
		aoProperty.SetValue(CBool(oNode.SelectSingleNode("vValue").InnerText))

	End Sub ' ImportPV2Property

	''' <summary>
	''' Parses with the invariant culture, so "1.5" means one and a half whatever the machine's
	''' decimal separator; iUnit is read only when the object reports HasUnits and is cast to eUnit.
	''' </summary>
	Public Sub ImportPV2Property(ByVal aoNode As XmlNode, ByVal aiID As Integer, ByVal aoProperty As TGSingle)

		Dim oNode As XmlNode

		oNode = aoNode.SelectSingleNode("Property[@iID=" & aiID.ToString(CultureInfo.InvariantCulture) & "]")
		aoProperty.SetValue(Single.Parse(oNode.SelectSingleNode("vValue").InnerText, CultureInfo.InvariantCulture))
		If aoProperty.HasUnits Then aoProperty.SetUnit(CType(CInt(oNode.SelectSingleNode("iUnit").InnerText), LORDATIX.Units.eUnit), False)

	End Sub ' ImportPV2Property

	''' <summary>
	''' XPathNavigator counterpart of the Single reader: same lookup, parsing and unit rule, using
	''' Value in place of InnerText.
	''' </summary>
	Public Sub ImportPV2Property(ByVal aoNode As XPath.XPathNavigator, ByVal aiID As Integer, ByVal aoProperty As TGSingle)

		Dim oNode As XPath.XPathNavigator

		oNode = aoNode.SelectSingleNode(String.Format("Property[@iID={0}]", aiID))
		aoProperty.SetValue(Single.Parse(oNode.SelectSingleNode("vValue").Value, CultureInfo.InvariantCulture))
		If aoProperty.HasUnits Then aoProperty.SetUnit(CType(CInt(oNode.SelectSingleNode("iUnit").Value), LORDATIX.Units.eUnit), False)

	End Sub ' ImportPV2Property

	Public Sub ImportPV2Property(ByVal aoNode As XmlNode, ByVal aiID As Integer, ByVal aoProperty As TGInt32)

		Dim oNode As XmlNode

		oNode = aoNode.SelectSingleNode("Property[@iID=" & aiID.ToString(CultureInfo.InvariantCulture) & "]")
		aoProperty.SetValue(CInt(oNode.SelectSingleNode("vValue").InnerText))

	End Sub ' ImportPV2Property

	''' <summary>
	''' Takes the text unchanged, so an empty vValue element gives an empty string.
	''' </summary>
	Public Sub ImportPV2Property(ByVal aoNode As XmlNode, ByVal aiID As Integer, ByVal aoProperty As TGString)

		Dim oNode As XmlNode

		oNode = aoNode.SelectSingleNode("Property[@iID=" & aiID.ToString(CultureInfo.InvariantCulture) & "]")
		aoProperty.SetValue(oNode.SelectSingleNode("vValue").InnerText)

	End Sub ' ImportPV2Property

	''' <summary>
	''' Array values are ArrayElement children of the Property, read in document order; none at all
	''' leaves a zero-length array.
	''' </summary>
	Public Sub ImportPV2Property(ByVal aoNode As XmlNode, ByVal aiID As Integer, ByVal aoProperty As TGSingleArray)

		Dim oNode As XmlNode
		Dim oArrayNodes As XmlNodeList

		oNode = aoNode.SelectSingleNode("Property[@iID=" & aiID.ToString(CultureInfo.InvariantCulture) & "]")

		oArrayNodes = oNode.SelectNodes("ArrayElement")
		' Resizing first makes every index from 0 to Count-1 exist before SetValue, e.g. three
		' ArrayElement children give size 3 and indices 0, 1, 2.
		aoProperty.Resize(oArrayNodes.Count, False)
		For iIndex As Integer = 0 To oArrayNodes.Count - 1
			' SelectSingleNode(".") returns the ArrayElement itself, so its own text is parsed.
			aoProperty.SetValue(Single.Parse(oArrayNodes.Item(iIndex).SelectSingleNode(".").InnerText, CultureInfo.InvariantCulture), iIndex)
		Next
		oArrayNodes = Nothing

		If aoProperty.HasUnits Then aoProperty.SetUnit(CType(CInt(oNode.SelectSingleNode("iUnit").InnerText), LORDATIX.Units.eUnit), False)

	End Sub ' ImportPV2Property

	Public Function OpenPV2File(ByVal aoXML As XmlDocument, ByVal asFile As String) As Boolean

		Dim bSuccess As Boolean

		Try
			Using stp As New FileStream(asFile, FileMode.Open, FileAccess.Read)
				' The first six bytes are skipped; everything after them must be a raw Deflate
				' stream, since DeflateStream reads no zlib or gzip header.
				stp.Position = 6
				Using dfs As New DeflateStream(stp, CompressionMode.Decompress)
					' The nested Using blocks dispose the reader, the inflater and the file in
					' turn, closing the file even when parsing fails.
					Using rdr As XmlReader = XmlReader.Create(dfs, New XmlReaderSettings())
						aoXML.Load(rdr)
					End Using
				End Using
			End Using

			bSuccess = True
		Catch ex As Exception
			Workspace.EventLog.AddError(ex)
		End Try

		Return bSuccess

	End Function ' OpenPV2File

	''' <summary>
	''' Edits the caller's document directly; steps are cumulative, so a version 15 project runs the
	''' 16, 17 and 18 steps in that order. An exception midway leaves the earlier steps applied and
	''' returns False.
	''' </summary>
	Public Function UpdatePV2Project(ByVal aoTargetProject As XmlNode) As Boolean

		Dim oSource As New XmlDocument
		Dim oSourceProject As XmlNode
		Dim oTargetDoc As XmlDocument
		Dim oSourceNode As XmlNode
		Dim oTargetNode As XmlNode
		Dim oTempNode As XmlNode
		Dim oTempNode2 As XmlNode
		Dim iVersion As Integer
		Dim bSuccess As Boolean

		Try
			' The first two characters of the Version attribute are dropped before conversion,
			' e.g. "ab12" gives 12; shorter or non-numeric text throws and ends as False.
			iVersion = CInt(aoTargetProject.SelectSingleNode("@Version").InnerText.Substring(2))

			' The template is loaded anew on each call and supplies every default node the steps
			' below copy.
			Using strm As Stream = LoadResource("PV2Project.xml")
				Using rdr As XmlReader = XmlReader.Create(strm, New XmlReaderSettings())
					oSource.Load(rdr)
				End Using
			End Using

			oSourceProject = oSource.DocumentElement
			oTargetDoc = aoTargetProject.OwnerDocument

			' Template nodes go through ImportNode because a node from another document cannot be
			' appended directly; passing True makes a deep copy owned by the target document.
			If iVersion < 3 Then
				' Add colAnalyses/clsAnalysisBG element
				aoTargetProject.SelectSingleNode("colAnalyses").AppendChild( _
				  oTargetDoc.ImportNode(oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG"), True))

				aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph/Property[@sName='sNumWheelOffsets']/iStoredDataType").InnerText = "3"
			End If

			' Only a version of exactly 3 is reworked; older files took the whole clsAnalysisBG
			' element from the template in the step above.
			If iVersion = 3 Then
				' Re-work BLD
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")

				' The strategies are imported before cloning, so the clone below already belongs
				' to the target document.
				oTempNode2 = oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("GrindingStrategies"), True)
				' Old GrindingLocations kept directly under the BG element are wrapped into a new
				' strategy cloned from the template's first one: key GS3, fixed name and
				' description, flag true, Property 4 taken from BG Property 2, and the locations
				' swapped for a copy of the old ones.
				If Not oTargetNode.SelectSingleNode("GrindingLocations") Is Nothing Then
					' Make a user-defined strategy
					oTempNode = oTempNode2.SelectSingleNode("GrindingStrategy[1]").CloneNode(True)
					oTempNode.SelectSingleNode("@Key").InnerText = "GS3"
					oTempNode.SelectSingleNode("Property[@iID=1]/vValue").InnerText = "User-Defined Strategy"
					oTempNode.SelectSingleNode("Property[@iID=2]/vValue").InnerText = "Grinding locations imported from a ZaldaTix 2.5 project."
					oTempNode.SelectSingleNode("Property[@iID=3]/vValue").InnerText = "true"
					oTempNode.SelectSingleNode("Property[@iID=4]/vValue").InnerText = oTargetNode.SelectSingleNode("Property[@iID=2]/vValue").InnerText
					oTempNode.RemoveChild(oTempNode.SelectSingleNode("GrindingLocations"))
					' The copy is taken here, before the original is removed from the BG element
					' further down.
					oTempNode.AppendChild(oTargetNode.SelectSingleNode("GrindingLocations").CloneNode(True))
					oTempNode2.AppendChild(oTempNode)

					oTargetNode.RemoveChild(oTargetNode.SelectSingleNode("GrindingLocations"))
				End If
				oTargetNode.AppendChild(oTempNode2)

				' Each existing RQIndex gets Properties 8 to 10 from the template RQIndex of the
				' same iType; an iType the template lacks leaves oTempNode2 as Nothing, so the
				' call throws and the function returns False.
				For Each oTempNode In oTargetNode.SelectNodes("RQIndexes/RQIndex")
					oTempNode2 = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG/RQIndexes/RQIndex[@iType=" & oTempNode.SelectSingleNode("@iType").InnerText & "]")
					oTempNode.AppendChild(oTargetDoc.ImportNode(oTempNode2.SelectSingleNode("Property[@iID=8]"), True))
					oTempNode.AppendChild(oTargetDoc.ImportNode(oTempNode2.SelectSingleNode("Property[@iID=9]"), True))
					oTempNode.AppendChild(oTargetDoc.ImportNode(oTempNode2.SelectSingleNode("Property[@iID=10]"), True))
				Next

				oTempNode = oTargetNode.SelectSingleNode("RQIndexes")
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				' Runs after the loop, so the three appended indexes never pass through it; e.g. 3
				' child nodes become 6, while 6 or more get nothing added.
				If oTempNode.ChildNodes.Count < 6 Then
					oTempNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("RQIndexes/RQIndex[@iType=2]"), True))
					oTempNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("RQIndexes/RQIndex[@iType=5]"), True))
					oTempNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("RQIndexes/RQIndex[@iType=6]"), True))
				End If

				' Properties 19 to 21 are added only when absent, so values already in the file
				' are kept.
				If oTargetNode.SelectSingleNode("Property[@iID=19]") Is Nothing Then
					oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=19]"), True))
				End If
				If oTargetNode.SelectSingleNode("Property[@iID=20]") Is Nothing Then
					oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=20]"), True))
				End If
				If oTargetNode.SelectSingleNode("Property[@iID=21]") Is Nothing Then
					oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=21]"), True))
				End If

				oTargetNode.SelectSingleNode("Property[@iID=4]/iLookupID").InnerText = "19"
			End If

			If iVersion < 5 Then
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
				oTargetNode.SelectSingleNode("Property[@iID=1]/iStringID").InnerText = "200"
			End If

			If iVersion < 6 Then
				' The template names this element Profilograph while older targets still use
				' clsAnalysisProfilograph, so source and target paths differ here.
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/Profilograph")

				' overwrite old format of interval property
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
				' Property 6 becomes data type 4 and loses iStoredDataType and vValue, so its old
				' stored value is discarded.
				oTempNode = oTargetNode.SelectSingleNode("Property[@iID=6]")
				oTempNode.SelectSingleNode("iDataType").InnerText = "4"
				oTempNode.RemoveChild(oTempNode.SelectSingleNode("iStoredDataType"))
				oTempNode.RemoveChild(oTempNode.SelectSingleNode("vValue"))
				oTempNode.SelectSingleNode("iUnitList").InnerText = "2,7"

				' set widths for new PowerSpectrum data type
				oTargetNode.SelectSingleNode("Property[@iID=7]/iUnitList").InnerText = "2,4,7,8"

				' select remaining properties based on depth-measuring method
				oTargetNode.RemoveChild(oTargetNode.SelectSingleNode("Property[@iID=8]"))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=9]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=10]"), True))

				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("PGChannels"), True))
			End If

			If iVersion < 7 Then
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=13]"), True))
			End If

			If iVersion < 8 Then
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/Profilograph")

				' The element may carry either name by now, so both are tried.
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
				If oTargetNode Is Nothing Then
					oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
				End If

				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=11]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=12]"), True))
			End If

			If iVersion < 9 Then
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
				' For files below 7, the Property 13 renamed here is the copy just appended in the
				' step above.
				oTargetNode.SelectSingleNode("Property[@iID=13]/@sName").InnerText = "OctaveBands"
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=14]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=15]"), True))
			End If

			If iVersion < 10 Then
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/Profilograph")

				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
				If oTargetNode Is Nothing Then
					oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
				End If

				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=13]"), True))
			End If

			If iVersion < 11 Then
				' Each analysis element gets the template's InputSet property from the analysis
				' with the same iType; unmatched elements are skipped, and one without an iType
				' attribute throws. Here oTargetNode holds a template node, not a target one.
				For Each oTargetInputNode As XmlNode In aoTargetProject.SelectNodes("colAnalyses/*")
					oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/*[@iType=" & oTargetInputNode.SelectSingleNode("@iType").InnerText & "]")
					If oSourceNode IsNot Nothing Then
						oTargetNode = oSourceNode.SelectSingleNode("Property[@sName='InputSet']")
						If oTargetNode IsNot Nothing Then
							oTargetInputNode.AppendChild(oTargetDoc.ImportNode(oTargetNode, True))
						End If
					End If
				Next
			End If

			If iVersion < 12 Then
				' WDG
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=23]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=24]"), True))
			End If

			If iVersion < 13 Then
				' Install Verification Threshold Value into BG
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=25]"), True))
			End If

			If iVersion < 14 Then
				' Add Length property to RS
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisRideSeg")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisRideSeg")
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=14]"), True))
			End If

			If iVersion < 15 Then
				' Add DaisyStyle to PG
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/Profilograph")
				' Only the Profilograph name is looked up in this step.
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=15]"), True))
			End If

			If iVersion < 16 Then
				' Add the CC properties
				oSourceNode = oSourceProject.SelectSingleNode("colAnalyses/clsAnalysisCC")
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisCC")
				' Setting InnerText replaces all children of Property 12 with the bare text "8";
				' the version 18 step detects exactly that text and rebuilds the element.
				oTargetNode.SelectSingleNode("Property[@iID=12]").InnerText = "8"
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=16]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=17]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=18]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=19]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=20]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=21]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=22]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=23]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=24]"), True))
				oTargetNode.AppendChild(oTargetDoc.ImportNode(oSourceNode.SelectSingleNode("Property[@iID=25]"), True))
				' Add the Certificate node
				oTargetNode = oTargetDoc.ImportNode(oSourceProject.SelectSingleNode("colAnalyses/Certification"), True)
				aoTargetProject.SelectSingleNode("colAnalyses").AppendChild(oTargetNode)

				Dim sOldKey As String
				Dim sNewKey As String
				' Every file class key is replaced by a new GUID, and each known reference to the
				' old key is rewritten in the same pass, before the next key is handled.
				For Each oTargetNode In aoTargetProject.SelectNodes("colFiles/Class/@sKey")
					sOldKey = oTargetNode.InnerText
					sNewKey = LORDATIX.Globals.CreateGUID
					oTargetNode.InnerText = sNewKey

					' Replace key in Property
					oTempNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph/Property[@iID=9]/vValue")
					' Compares the old key with the text before the first dash minus its last
					' character; e.g. "K1x-7" gives IndexOf 3 and Substring(0, 2) "K1", so a
					' matching key rewrites it as the new key, "|" and "7". Non-empty text with no
					' dash makes the length -2, which throws and ends as False.
					If oTempNode.InnerText.Length > 0 Then
						' Find dash and swap the key
						Dim iPosition As Integer = oTempNode.InnerText.IndexOf("-", StringComparison.Ordinal)
						If sOldKey = oTempNode.InnerText.Substring(0, iPosition - 1) Then oTempNode.InnerText = sNewKey & "|" & oTempNode.InnerText.Substring(iPosition + 1)
					End If
					' Replace key in Property
					oTempNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph/Property[@iID=13]/vValue")
					If oTempNode.InnerText.Length > 0 Then
						' Find dash and swap the key
						Dim iPosition As Integer = oTempNode.InnerText.IndexOf("-", StringComparison.Ordinal)
						If sOldKey = oTempNode.InnerText.Substring(0, iPosition - 1) Then oTempNode.InnerText = sNewKey & "|" & oTempNode.InnerText.Substring(iPosition + 1)
					End If
					' Replace key in PGChannel
					For Each oTempNode In aoTargetProject.SelectNodes("colAnalyses/Profilograph/PGChannels/PGChannel/Property[@iID=1]/vValue")
						' Only exact matches change; other channel values stay as they are.
						If oTempNode.InnerText = sOldKey Then oTempNode.InnerText = sNewKey
					Next
					' Replace key in CC Property
					For Each oTempNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisCC/Property[@iID=11]/vValue")
						If oTempNode.InnerText = sOldKey Then oTempNode.InnerText = sNewKey
					Next
					' Replace key in PB CrossSlope Property
					For Each oTempNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisPB/Property[@iID=1]/vValue")
						If oTempNode.InnerText = sOldKey Then oTempNode.InnerText = sNewKey
					Next
					' Replace key in BG GrindingStrategy Property
					For Each oTempNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisBG/GrindingStrategies/GrindingStrategy/Property[@iID=4]/vValue")
						If oTempNode.InnerText = sOldKey Then oTempNode.InnerText = sNewKey
					Next
					' Replace key in BG Property
					For Each oTempNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisBG/Property[@iID=2]/vValue")
						If oTempNode.InnerText = sOldKey Then oTempNode.InnerText = sNewKey
					Next
				Next
			End If

			If iVersion < 17 Then
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/Certification")
				' The Certification schema uses ID, Value and IsArray rather than iID and vValue.
				oTempNode = oTargetNode.SelectSingleNode("Property[@ID=14]")
				' A single Value becomes an Array: "abc" turns into an Array holding one Item
				' "abc", while an empty Value leaves an empty Array. A property with no Value
				' child is left alone.
				If oTempNode.SelectSingleNode("Value") IsNot Nothing Then
					' Change the Property type if an old CC cert.
					oTempNode.SelectSingleNode("@IsArray").InnerText = "true"

					' Move the Value to an Array node
					oTempNode2 = oTempNode.OwnerDocument.CreateElement("Array")
					If oTempNode.SelectSingleNode("Value").InnerText.Length > 0 Then
						' Create Element and copy value to Item node
						oSourceNode = oTempNode.OwnerDocument.CreateElement("Item")
						oSourceNode.InnerText = oTempNode.SelectSingleNode("Value").InnerText
						oTempNode2.AppendChild(oSourceNode)
					End If
					oTempNode.RemoveChild(oTempNode.SelectSingleNode("Value"))
					oTempNode.AppendChild(oTempNode2)
				End If
				oTempNode = Nothing
			End If

			If iVersion < 18 Then
				oTargetNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisCC")
				oTempNode = oTargetNode.SelectSingleNode("Property[@iID=12]")
				' InnerXml equal to "8" means only the bare text left by the version 16 step
				' remains; clearing it comes before adding iDataType 8 and an empty vValue.
				If oTempNode.InnerXml = "8" Then
					oTempNode.InnerText = ""
					oSourceNode = oTempNode.OwnerDocument.CreateElement("iDataType")
					oSourceNode.InnerText = "8"
					oTempNode.AppendChild(oSourceNode)
					oSourceNode = oTempNode.OwnerDocument.CreateElement("vValue")
					oSourceNode.InnerText = ""
					oTempNode.AppendChild(oSourceNode)
				End If
				oTempNode = Nothing
			End If

			' No step above matches a version over 18, so that document is left unchanged and only
			' the error is logged; exactly 18 succeeds without changes.
			If iVersion > 18 Then
				Workspace.EventLog.AddError( _
				  "ZaldaTix.Common.modImportPV2", _
				  "UpdatePV2Project", _
				  "", _
				  LORDATIX.EventLogger.eEventType.tgError, _
				  "This file is from a newer version of ZaldaTix and cannot be opened.", _
				  "")
			Else
				bSuccess = True
			End If

		Catch ex As Exception
			Workspace.EventLog.AddError(ex)
		End Try

		Return bSuccess

	End Function ' UpdatePV2Project

	''' <summary>
	''' Upgrades a template's InputSet elements, picked by SetType, against the same resource. Here
	''' the version is the whole attribute, with no characters skipped. ImportNode runs inside each
	''' loop because one node can have only one parent, so every matching InputSet gets its own
	''' copy.
	''' </summary>
	Public Function UpdatePV2Template(ByVal aoTargetInputSets As XmlNode) As Boolean

		Dim oSource As New XmlDocument
		Dim oSourceInputSets As XmlNode
		Dim oTargetNode As XmlNode
		Dim oTargetDoc As XmlDocument
		Dim oTargetInputSets As XmlNode
		Dim iVersion As Integer
		Dim bSuccess As Boolean

		Try
			iVersion = CInt(aoTargetInputSets.SelectSingleNode("@Version").InnerText)

			Using strm As Stream = LoadResource("PV2Project.xml")
				Using rdr As XmlReader = XmlReader.Create(strm, New XmlReaderSettings())
					oSource.Load(rdr)
				End Using
			End Using

			oSourceInputSets = oSource.DocumentElement.SelectSingleNode("colAnalyses")
			oTargetDoc = aoTargetInputSets.OwnerDocument

			If iVersion < 13 Then
				oTargetNode = oSourceInputSets.SelectSingleNode("clsAnalysisBG/Property[@iID=25]")
				' The loop variable reuses oTargetInputSets, while the original set stays in
				' aoTargetInputSets.
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=11]")
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode, True))
				Next oTargetInputSets
			End If

			If iVersion < 14 Then
				oTargetNode = oSourceInputSets.SelectSingleNode("clsAnalysisRideSeg/Property[@iID=14]")
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=8]")
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode, True))
				Next oTargetInputSets
			End If

			If iVersion < 15 Then
				oTargetNode = oSourceInputSets.SelectSingleNode("Profilograph/Property[@iID=15]")
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=3]")
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode, True))
				Next oTargetInputSets
			End If

			' Only Properties 16 to 23 are added here; 24 and 25 come in the version 18 step, so a
			' set below 16 ends with 16 to 25.
			If iVersion < 16 Then
				oTargetNode = oSourceInputSets.SelectSingleNode("clsAnalysisCC")
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=6]")
					oTargetInputSets.SelectSingleNode("Property[@iID=12]/iDataType").InnerText = "8"
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=16]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=17]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=18]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=19]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=20]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=21]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=22]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=23]"), True))
				Next oTargetInputSets
			End If

			If iVersion < 18 Then
				oTargetNode = oSourceInputSets.SelectSingleNode("clsAnalysisCC")
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=6]")
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=24]"), True))
					oTargetInputSets.AppendChild(oTargetDoc.ImportNode(oTargetNode.SelectSingleNode("Property[@iID=25]"), True))
				Next oTargetInputSets

				' These loops walk Property elements, not InputSets. Each is renamed, marked as an
				' array and given an empty Array if it lacks one, and its Value is dropped without
				' being carried into the Array.
				For Each oTargetInputSets In aoTargetInputSets.SelectNodes("InputSet[@SetType=13]/Property[@ID=14]")
					oTargetInputSets.SelectSingleNode("@Name").InnerText = "sReferenceFileKeys"
					oTargetInputSets.SelectSingleNode("@IsArray").InnerText = "true"
					If oTargetInputSets.SelectSingleNode("Array") Is Nothing Then
						oTargetInputSets.AppendChild(oTargetDoc.CreateElement("Array"))
					End If
					If oTargetInputSets.SelectSingleNode("Value") IsNot Nothing Then
						oTargetInputSets.RemoveChild(oTargetInputSets.SelectSingleNode("Value"))
					End If
				Next oTargetInputSets
			End If

			' Same newer-version rule as the project upgrade: nothing changes and False is
			' returned.
			If iVersion > 18 Then
				Workspace.EventLog.AddError( _
				  "ZaldaTix.Common.modImportPV2", _
				  "UpdatePV2Template", _
				  "", _
				  LORDATIX.EventLogger.eEventType.tgError, _
				  "This file is from a newer version of ZaldaTix and cannot be opened.", _
				  "")
			Else
				bSuccess = True
			End If
		Catch ex As Exception
			Workspace.EventLog.AddError(ex)
		End Try

		Return bSuccess

	End Function ' UpdatePV2Template

#End Region ' Subs

End Module
