' Upgrades a saved project node and a set of input-set nodes, both in place, from an older
' numbered format to the layout handled at version 18, copying new nodes from the PV2Project.xml
' template resource. UpdateProject and UpdateTemplate each load their own copy of that template,
' read the stored version, and run a chain of version-gated steps in ascending order. An old file
' therefore passes through every later step, and some steps depend on nodes that an earlier step
' created. Template nodes are brought in with ImportNode because they belong to a different
' XmlDocument. Each method returns True for versions up to 18, logs and returns False for a newer
' version, and returns False after reporting any exception, which can leave the target partly
' changed.
Imports System.IO
Imports Microsoft.Extensions.Logging

''' <summary>
''' Holds no state besides the logger; both methods edit the XmlNode they are given rather than
''' building a new document.
''' </summary>
Friend NotInheritable Class Zaldatix2ProjectHelpers

    ''' <summary>
    ''' Used only for the warning about files newer than version 18; exceptions are reported through
    ''' Instrumentation.AddException instead.
    ''' </summary>
    Private ReadOnly _Logger As ILogger(Of Zaldatix2ProjectHelpers) = Instrumentation.LoggerFactory.CreateLogger(Of Zaldatix2ProjectHelpers)()

    ''' <summary>
    ''' Expects aoTargetProject to be the project element, carrying a Version attribute and
    ''' colAnalyses and colFiles children; every edit lands in its owner document.
    ''' </summary>
    Public Function UpdateProject(
            aoTargetProject As Xml.XmlNode
            ) As Boolean

        Dim lo As New Xml.XmlDocument
        Try
            ' Substring(2) skips the first two characters before conversion, so text whose
            ' characters from index 2 onward read 15 gives version 15; shorter or non-numeric text
            ' throws and the method returns False.
            Dim liFileVersion As Int32 = CInt(aoTargetProject.SelectSingleNode("@Version").InnerText.Substring(2))
            'Load the template file.
            Using loStream As IO.Stream = LoadResource("PV2Project.xml")
                Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings())
                    lo.Load(loReader)
                End Using

            End Using

            ' loTemplate is only read from, while loProjectXml owns the target and is the document
            ' that every imported or created node must belong to.
            Dim loTemplate As Xml.XmlNode = lo.DocumentElement
            Dim loProjectXml As Xml.XmlDocument = aoTargetProject.OwnerDocument

            ' Steps use less-than tests so they accumulate: a version 2 file runs this step and
            ' every later less-than step, but not the equals-3 block below.
            If liFileVersion < 3 Then
                'Add the new clsAnalysisBG class to the Analyses collection.
                aoTargetProject.SelectSingleNode("colAnalyses").AppendChild(loProjectXml.ImportNode(loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG"), True))
                'Update the number of wheel paths for the Profilograph.
                aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph/Property[@sName='sNumWheelOffsets']/iStoredDataType").InnerText = "3"
            End If

            ' Runs only for a file stored at exactly version 3, where the Background analysis (y)
            ' already exists in the target. Its flat GrindingLocations list is moved into a new
            ' user-defined strategy inside the template's GrindingStrategies collection (z).
            If liFileVersion = 3 Then
                Dim x, y, z, q, iNode As Xml.XmlNode
                'Get the Background analysis template.
                x = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG")

                'Add the new Background class to the targetproject.
                y = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")
                'Add the new Background Analysis data to the target project and remove any deprecated nodes.
                'Need to break the GrindingStrategies collection and Grinding location allocation to the new GrindingStrategy class.
                z = loProjectXml.ImportNode(x.SelectSingleNode("GrindingStrategies"), True)
                ' Without old GrindingLocations, the template strategies are attached unchanged.
                If y.SelectSingleNode("GrindingLocations") IsNot Nothing Then

                    ' Cloning from z, which is already imported, keeps the copy in the project
                    ' document, so it can be appended to z without another ImportNode. Property 4
                    ' takes the text of the Background's own Property 2, and the template's
                    ' GrindingLocations are swapped for a copy of the target's.
                    iNode = z.SelectSingleNode("GrindingStrategy[1]").CloneNode(True)
                    iNode.SelectSingleNode("@Key").InnerText = "GS3"
                    iNode.SelectSingleNode("Property[@iID=1]/vValue").InnerText = "User-Defined Strategy"
                    iNode.SelectSingleNode("Property[@iID=2]/vValue").InnerText = "Grinding locations imported from a ZaldaTix 2.5 project."
                    iNode.SelectSingleNode("Property[@iID=3]/vValue").InnerText = "true"
                    iNode.SelectSingleNode("Property[@iID=4]/vValue").InnerText = y.SelectSingleNode("Property[@iID=2]/vValue").InnerText
                    iNode.RemoveChild(iNode.SelectSingleNode("GrindingLocations"))
                    iNode.AppendChild(y.SelectSingleNode("GrindingLocations").CloneNode(True))

                    z.AppendChild(iNode)

                    ' Removed only after it has been cloned into the new strategy, so the
                    ' locations end up only under GS3.
                    y.RemoveChild(y.SelectSingleNode("GrindingLocations"))
                End If
                y.AppendChild(z)

                'Add the new fields to the existing RQIndize nodes and add the new RQ indexes.
                For Each q In y.SelectNodes("RQIndexes/RQIndex")
                    ' The template index is found by the same iType. If the template has no
                    ' RQIndex of that type, iNode is Nothing, the next call throws, and the update
                    ' ends with False.
                    iNode = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG/RQIndexes/RQIndex[@iType=" & q.SelectSingleNode("@iType").InnerText & "]")
                    q.AppendChild(loProjectXml.ImportNode(iNode.SelectSingleNode("Property[@iID=8]"), True))
                    q.AppendChild(loProjectXml.ImportNode(iNode.SelectSingleNode("Property[@iID=9]"), True))
                    q.AppendChild(loProjectXml.ImportNode(iNode.SelectSingleNode("Property[@iID=10]"), True))
                Next

                q = y.SelectSingleNode("RQIndexes")
                x = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG")
                ' ChildNodes counts every child node of RQIndexes. With 3 children, the appends of
                ' iType 2, 5 and 6 bring the count to 6; with 6 or more, nothing is added.
                If q.ChildNodes.Count < 6 Then
                    q.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("RQIndexes/RQIndex[@iType=2]"), True))
                    q.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("RQIndexes/RQIndex[@iType=5]"), True))
                    q.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("RQIndexes/RQIndex[@iType=6]"), True))
                End If

                ' Properties 19 to 21 are each added only when missing, so a repeated run does not
                ' duplicate them, unlike the RQIndex appends above.
                If y.SelectSingleNode("Property[@iID=19]") Is Nothing Then y.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("Property[@iID=19]"), True))
                If y.SelectSingleNode("Property[@iID=20]") Is Nothing Then y.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("Property[@iID=20]"), True))
                If y.SelectSingleNode("Property[@iID=21]") Is Nothing Then y.AppendChild(loProjectXml.ImportNode(x.SelectSingleNode("Property[@iID=21]"), True))
                y.SelectSingleNode("Property[@iID=4]/iLookupID").InnerText = "19"
            End If

            If liFileVersion < 5 Then
                'Update to new FFT units widnows as a percentage of the waveleangth 11/30/2010
                Dim lnode As Xml.XmlNode
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
                lnode.SelectSingleNode("Property[@iID=1]/iStringID").InnerText = "200"

            End If
            If liFileVersion < 6 Then
                'Convert Profilograph scallop value to feet. 10/27/2011
                'Added for ZaldaTix 4. 1/12/2011
                Dim lnode, lNodeDoc, lNode2 As Xml.XmlNode
                Const lsScallop As String = "Property[@iID=6]"
                ' The template names this analysis Profilograph, while the target is looked up as
                ' clsAnalysisProfilograph. A target without that element makes lnode Nothing, and
                ' the step throws.
                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/Profilograph")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
                lNode2 = lnode.SelectSingleNode(lsScallop)
                ' Property 6 becomes a data type 4 field with no stored type or value and units 2
                ' and 7. Property 8 is then dropped, and 9, 10 and PGChannels are taken from the
                ' template.
                lNode2.SelectSingleNode("iDataType").InnerText = "4"
                lNode2.RemoveChild(lNode2.SelectSingleNode("iStoredDataType"))
                lNode2.RemoveChild(lNode2.SelectSingleNode("vValue"))
                lNode2.SelectSingleNode("iUnitList").InnerText = "2,7"

                'Added for ZaldaTix 4.
                'Adjust the value unit list to add In and Deg to the Offset Value.
                lnode.SelectSingleNode("Property[@iID=7]/iUnitList").InnerText = "2,4,7,8"

                'Add the new fields to the existing Profilograph analysis.
                lnode.RemoveChild(lnode.SelectSingleNode("Property[@iID=8]"))
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=9]"), True))
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=10]"), True))
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("PGChannels"), True))
            End If

            If liFileVersion < 7 Then
                'Add the new PSD fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisPSD")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=13]"), True))
            End If

            If liFileVersion < 8 Then
                'Add the new Profilograph fields.
                Dim lNodeDoc, lNode As Xml.XmlNode
                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/Profilograph")
                lNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
                ' The target may carry either element name; clsAnalysisProfilograph is tried
                ' first.
                If lNode Is Nothing Then
                    lNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
                End If
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=11]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=12]"), True))
            End If

            If liFileVersion < 9 Then
                'Add the PSD Analysis fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisPSD")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisPSD")

                'Adjust the join an frequency strings to the enum value for these fields.
                lnode.SelectSingleNode("Property[@iID=13]/@sName").InnerText = "OctaveBands"
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=14]"), True))
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=15]"), True))
            End If

            If liFileVersion < 10 Then
                'Add the new Profilograph field.
                Dim lNodeDoc, lNode As Xml.XmlNode
                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/Profilograph")
                lNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")

                If lNode Is Nothing Then
                    lNode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
                End If
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=13]"), True))
            End If

            If liFileVersion < 11 Then
                'Add the new InputSet fields to the Analyses.
                Dim lnode1, lnode2, lnode3 As Xml.XmlNode
                For Each lnode1 In aoTargetProject.SelectNodes("colAnalyses/*")
                    ' Pairs each analysis with a template analysis by iType rather than by element
                    ' name. Analyses with no template match, or whose match has no InputSet
                    ' property, are left unchanged, and an analysis without an iType attribute
                    ' throws.
                    lnode2 = loTemplate.SelectSingleNode("colAnalyses/*[@iType=" & lnode1.SelectSingleNode("@iType").InnerText & "]")
                    If lnode2 IsNot Nothing Then
                        lnode3 = lnode2.SelectSingleNode("Property[@sName='InputSet']")
                        If lnode3 IsNot Nothing Then
                            lnode1.AppendChild(loProjectXml.ImportNode(lnode3, True))
                        End If
                    End If
                Next
            End If

            If liFileVersion < 12 Then
                'Add the new Background analysis fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")

                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=23]"), True))
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=24]"), True))
            End If

            If liFileVersion < 13 Then
                'Add the new Background analysis fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisBG")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisBG")

                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=25]"), True))
            End If

            If liFileVersion < 14 Then
                'Add the new Ride quality fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisRideSeg")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisRideSeg")
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=14]"), True))
            End If

            If liFileVersion < 15 Then
                'Add the new Profilograph fields.
                Dim lnode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/Profilograph")
                lnode = aoTargetProject.SelectSingleNode("colAnalyses/Profilograph")
                ' The lookup order is reversed here, with Profilograph tried first; either order
                ' finds the same element when only one name is present.
                If lnode Is Nothing Then
                    lnode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisProfilograph")
                End If
                lnode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=15]"), True))
            End If

            If liFileVersion < 16 Then
                'Add the new clsAnalysisCC fields for crossfalls
                Dim lNode, lNodeDoc As Xml.XmlNode

                lNodeDoc = loTemplate.SelectSingleNode("colAnalyses/clsAnalysisCC")
                lNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisCC")
                ' Setting InnerText replaces every child of Property 12 with the bare text 8. The
                ' version 18 step later recognises exactly that content and rebuilds child
                ' elements from it.
                lNode.SelectSingleNode("Property[@iID=12]").InnerText = "8"

                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=16]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=17]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=18]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=19]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=20]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=21]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=22]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=23]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=24]"), True))
                lNode.AppendChild(loProjectXml.ImportNode(lNodeDoc.SelectSingleNode("Property[@iID=25]"), True))

                'Add the fields for the Certification.
                lNode = loProjectXml.ImportNode(loTemplate.SelectSingleNode("colAnalyses/Certification"), True)
                ' Certification is appended whole from the template. For files older than 16, this
                ' supplies the Property ID 14 that the version 17 step edits.
                aoTargetProject.SelectSingleNode("colAnalyses").AppendChild(lNode)

                'Add GUID's.
                Dim lsOldGUID, lsNewGUID As String
                ' Each file class key gets a fresh value from CreateGUID, and every analysis
                ' reference equal to the old key is rewritten in the same pass, so lsOldGUID has
                ' to be captured before the attribute is overwritten.
                For Each lNode1 As Xml.XmlNode In aoTargetProject.SelectNodes("colFiles/Class/@sKey")
                    lsOldGUID = lNode1.InnerText
                    lsNewGUID = CreateGUID()
                    lNode1.InnerText = lsNewGUID

                    'Update the Profilograph InputSet field.
                    lNode = aoTargetProject.SelectSingleNode("colAnalyses/*[self::Profilograph or self::clsAnalysisProfilograph]/Property[@iID=9]/vValue")
                    ' The value is read as a key, a hyphen and a remainder, and Substring(0, i -
                    ' 1) stops one character before the hyphen. For ABCx-rest, i is 4 and the
                    ' compared text is ABC; a match becomes the new key, a bar, then rest. With no
                    ' hyphen or a hyphen at index 0 the length goes negative and throws, as does a
                    ' missing Profilograph element.
                    If lNode.InnerText.Length > 0 Then
                        Dim i As Int32 = lNode.InnerText.IndexOf("-", StringComparison.Ordinal)
                        If lsOldGUID = lNode.InnerText.Substring(0, i - 1) Then
                            lNode.InnerText = lsNewGUID & "|" & lNode.InnerText.Substring(i + 1)
                        End If
                    End If
                    'Update the Profilograph Reference set field
                    lNode = aoTargetProject.SelectSingleNode("colAnalyses/*[self::Profilograph or self::clsAnalysisProfilograph]/Property[@iID=13]/vValue")
                    ' Same parsing as the InputSet field above, applied to the reference set in
                    ' Property 13.
                    If lNode.InnerText.Length > 0 Then
                        Dim i As Int32 = lNode.InnerText.IndexOf("-", StringComparison.Ordinal)
                        If lsOldGUID = lNode.InnerText.Substring(0, i - 1) Then
                            lNode.InnerText = lsNewGUID & "|" & lNode.InnerText.Substring(i + 1)
                        End If
                    End If

                    'Update the Profilograph PGChannel Input set field.
                    For Each lNode In aoTargetProject.SelectNodes("colAnalyses/*[self::Profilograph or self::clsAnalysisProfilograph]/PGChannels/PGChannel/Property[@iID=1]/vValue")
                        ' Channel, crossfall, pavement base and Background references hold the
                        ' bare key, so each is compared and replaced whole.
                        If lNode.InnerText = lsOldGUID Then
                            lNode.InnerText = lsNewGUID
                        End If
                    Next

                    'Update the XSF Input set field.
                    For Each lNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisCC/Property[@iID=11]/vValue")
                        If lNode.InnerText = lsOldGUID Then
                            lNode.InnerText = lsNewGUID
                        End If
                    Next
                    'Update the Pavement Base Input set field
                    For Each lNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisPB/Property[@iID=1]/vValue")
                        If lNode.InnerText = lsOldGUID Then
                            lNode.InnerText = lsNewGUID
                        End If
                    Next

                    'Update the Background Inputset collection
                    For Each lNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisBG/GrindingStrategies/GrindingStrategy/Property[@iID=4]/vValue")
                        If lNode.InnerText = lsOldGUID Then
                            lNode.InnerText = lsNewGUID
                        End If
                    Next

                    For Each lNode In aoTargetProject.SelectNodes("colAnalyses/clsAnalysisBG/Property[@iID=2]/vValue")
                        If lNode.InnerText = lsOldGUID Then
                            lNode.InnerText = lsNewGUID
                        End If
                    Next
                Next

            End If

            If liFileVersion < 17 Then
                'Update the class collection to string array, add Value node or remove depending on the version number.
                Dim lNode As Xml.XmlNode
                ' Property 14 of Certification is matched by @ID rather than the @iID used
                ' elsewhere. A single Value becomes an Array holding one Item with the same text,
                ' an empty Value becomes an empty Array, and a property without Value is left
                ' alone. IsArray must already exist, or the step throws.
                Dim lnode1 As Xml.XmlNode = aoTargetProject.SelectSingleNode("colAnalyses/Certification")
                Dim lnode2 As Xml.XmlNode = lnode1.SelectSingleNode("Property[@ID=14]")
                If lnode2.SelectSingleNode("Value") IsNot Nothing Then
                    lnode2.SelectSingleNode("@IsArray").InnerText = "true"
                    ' Created from lnode2's owner document, which is the project document, so no
                    ' import is needed.
                    lNode = lnode2.OwnerDocument.CreateElement("Array")
                    If lnode2.SelectSingleNode("Value").InnerText.Length > 0 Then
                        Dim lNodeToAdd As Xml.XmlNode = lnode2.OwnerDocument.CreateElement("Item")
                        lNodeToAdd.InnerText = lnode2.SelectSingleNode("Value").InnerText
                        lNode.AppendChild(lNodeToAdd)
                    End If
                    lnode2.RemoveChild(lnode2.SelectSingleNode("Value"))
                    lnode2.AppendChild(lNode)
                End If
            End If

            If liFileVersion < 18 Then
                'Update Crossfall Shoulder check default same as Type 9
                Dim lNode As Xml.XmlNode
                Dim lnode1 As Xml.XmlNode = aoTargetProject.SelectSingleNode("colAnalyses/clsAnalysisCC")
                Dim lnode2 As Xml.XmlNode = lnode1.SelectSingleNode("Property[@iID=12]")
                ' Matches only when the whole content is exactly 8, as written by the version 16
                ' step. The bare text is cleared so that Property 12 ends up holding only the
                ' iDataType 8 and empty vValue elements.
                If lnode2.InnerXml = "8" Then
                    lnode2.InnerText = ""
                    lNode = lnode2.OwnerDocument.CreateElement("iDataType")
                    lNode.InnerText = "8"
                    lnode2.AppendChild(lNode)
                    lNode = lnode2.OwnerDocument.CreateElement("vValue")
                    lNode.InnerText = ""
                    lnode2.AppendChild(lNode)
                End If
            End If

            ' A newer file fails every test above, so it reaches this point unchanged and is
            ' rejected with False.
            If liFileVersion > 18 Then
                _Logger.LogWarning("{MethodName}: This file is from a newer version of ZaldaTix and cannot be opened.", NameOf(UpdateProject))
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            ' Any failing step ends here and the method returns False, with the steps already
            ' applied left in the target document.
            Instrumentation.AddException(ex, GetType(Zaldatix2Helpers))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Brings the InputSet children of aoTargetInputSets up to version 18 by appending the same
    ''' template properties that UpdateProject adds to analyses, choosing each InputSet by its
    ''' SetType attribute.
    ''' </summary>
    Public Function UpdateTemplate(
            aoTargetInputSets As Xml.XmlNode
            ) As Boolean

        Dim lo As New Xml.XmlDocument
        Dim loTemplate, loTargetXMLTemplate, loInput As Xml.XmlNode
        Dim loTargetXML As Xml.XmlDocument
        Try
            ' Converted whole, without the two-character skip used for project versions.
            Dim lsOldQTVersion As Int32 = CInt(aoTargetInputSets.SelectSingleNode("@Version").InnerText)
            Using loStream As IO.Stream = LoadResource("PV2Project.xml")
                Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings())
                    lo.Load(loReader)
                End Using

            End Using

            ' Only the template's colAnalyses element is used, so every path below is relative to
            ' it.
            loTemplate = lo.DocumentElement.SelectSingleNode("colAnalyses")
            loTargetXML = aoTargetInputSets.OwnerDocument

            ' SetType 11 sets receive Background property 25, the field UpdateProject adds at its
            ' version 13 step; the version thresholds match the project steps, keeping input sets
            ' and analyses alike.
            If lsOldQTVersion < 13 Then
                'Update the pre 1.3 version to the current version.
                loTargetXMLTemplate = loTemplate.SelectSingleNode("clsAnalysisBG/Property[@iID=25]")

                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=11]")
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate, True))
                Next
            End If

            'Update the pre 1.4 version to the 1.4 version
            If lsOldQTVersion < 14 Then
                'Update the IRI <3feet data check for Ride Quality paths
                loTargetXMLTemplate = loTemplate.SelectSingleNode("clsAnalysisRideSeg/Property[@iID=14]")

                ' SetType 8 sets get the Ride quality property 14, matching the project's version
                ' 14 step.
                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=8]")
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate, True))
                Next
            End If

            If lsOldQTVersion < 15 Then
                'Update the ref check for for profilograph paths
                loTargetXMLTemplate = loTemplate.SelectSingleNode("Profilograph/Property[@iID=15]")

                ' SetType 3 sets get Profilograph property 15 from the template's Profilograph
                ' element.
                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=3]")
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate, True))
                Next
            End If

            If lsOldQTVersion < 16 Then
                'Update the 1.5 version to the 1.6 version
                loTargetXMLTemplate = loTemplate.SelectSingleNode("clsAnalysisCC")

                ' For SetType 6 sets, Property 12 keeps its element layout and only its iDataType
                ' becomes 8, unlike the bare text the project step writes. Properties 16 to 23 are
                ' added here, and 24 and 25 are added at the version 18 step. A set without
                ' Property 12/iDataType throws.
                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=6]")
                    loInput.SelectSingleNode("Property[@iID=12]/iDataType").InnerText = "8"

                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=16]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=17]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=18]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=19]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=20]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=21]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=22]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=23]"), True))
                Next
            End If

            If lsOldQTVersion < 18 Then
                loTargetXMLTemplate = loTemplate.SelectSingleNode("clsAnalysisCC")

                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=6]")
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=24]"), True))
                    loInput.AppendChild(loTargetXML.ImportNode(loTargetXMLTemplate.SelectSingleNode("Property[@iID=25]"), True))
                Next

                'Update the Certification array field to the correct type. Field Key=14
                For Each loInput In aoTargetInputSets.SelectNodes("InputSet[@SetType=13]/Property[@ID=14]")
                    ' Renames Property ID 14 of Certification sets and switches it to array form.
                    ' Array is added only if absent and Value is removed only if present, so a
                    ' rerun leaves one Array. The Name and IsArray attributes must exist, or the
                    ' step throws.
                    loInput.SelectSingleNode("@Name").InnerText = "sReferenceFileKeys"
                    loInput.SelectSingleNode("@IsArray").InnerText = "true"
                    If loInput.SelectSingleNode("Array") Is Nothing Then
                        loInput.AppendChild(loTargetXML.CreateElement("Array"))
                    End If
                    If loInput.SelectSingleNode("Value") IsNot Nothing Then
                        loInput.RemoveChild(loInput.SelectSingleNode("Value"))
                    End If
                Next

            End If

            ' As in UpdateProject, a newer version passes every step untouched and returns False.
            If lsOldQTVersion > 18 Then
                _Logger.LogWarning("{MethodName}: This file is from a newer version of ZaldaTix and cannot be opened.", NameOf(UpdateTemplate))
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Instrumentation.AddException(ex, GetType(Zaldatix2Helpers))
        End Try
        Return False
    End Function

End Class
