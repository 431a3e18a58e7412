' Keeps the application's analysis templates in a key-indexed observable dictionary: built-in
' templates come from embedded XML resources and code-generated XML, and user templates are
' layered on top from a password-protected zip file or an older XML input-set file. The
' constructor loads built-ins first, so user templates with the same key replace them, and then
' makes sure each analysis type has a default. Write saves only non-original templates back to the
' zip, so built-ins are rebuilt from code on every start. Removing a template, importing, and
' MakeDefault all keep to one rule: per type, the default is a user template when one is chosen
' and otherwise the original.
Imports System.Collections.ObjectModel
Imports ICSharpCode.SharpZipLib.Zip
Imports ZaldaTix.Common.Analyses
Imports LORDATIX
Imports LORDATIX.Collections
Imports LORDATIX.Extensions

Public NotInheritable Class AnalysisTemplateCollection
    Inherits ObservableDictionary(Of String, AnalysisTemplate)

    ''' <summary>
    ''' Destination used by Save; loading in the constructor reads fixed per-user paths, not this
    ''' file.
    ''' </summary>
    Private ReadOnly msFile As String
    ''' <summary>
    ''' Zip password used both when writing and when reading archives; changing it makes previously
    ''' saved archives unreadable.
    ''' </summary>
    Private Const msKey As String = "10077898-59D8-463a-A364-AC2818EC6A7E"

    ''' <summary>
    ''' Order matters: built-ins must exist before user files are merged, because imports replace by
    ''' key and demote the original default, and EnsureDefaultsExist needs the originals present.
    ''' </summary>
    Public Sub New(ByVal aFile As String)
        msFile = aFile

        AddDefaultTemplates()
        Try
            ' Looks first in the per-user local application-data folder and falls back to the
            ' roaming folder only when the local file is absent, so at most one file is loaded.
            Dim lsFile As String = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "The Prisavia Group\ZaldaTix 4.0"), "Analysis Templates.pvat")
            If IO.File.Exists(lsFile) Then
                AddFromFile(lsFile)
            Else
                lsFile = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 4.0"), "Analysis Templates.pvat")
                If IO.File.Exists(lsFile) Then
                    AddFromFile(lsFile)
                End If
            End If

        Catch ex As Exception
            ' A corrupt or unreadable user file is only logged, so construction still ends with
            ' the built-in templates.
            Instrumentation.AddException(ex, GetType(AnalysisTemplateCollection))
        End Try
        EnsureDefaultsExist()
    End Sub

    ''' <summary>
    ''' Loads one embedded XML resource as a template without replacing an existing key.
    ''' </summary>
    Private Sub AddFromAssembly(ByVal aAssembly As Reflection.Assembly, ByVal aFilename As String)
        Dim loTemplate As New Xml.XmlDocument

        Using loStream As IO.Stream = aAssembly.GetManifestResourceStream(aFilename)
            Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings)
                loTemplate.Load(loReader)
            End Using

            ' Added after the reader is disposed but while the resource stream is still open; the
            ' template is built from the already loaded XmlDocument.
            Add(New AnalysisTemplate(loTemplate), False)
        End Using
    End Sub

    ''' <summary>
    ''' When a template is removed, its type's default falls back to the original (an empty key
    ''' selects originals in MakeDefault), and the change is persisted at once.
    ''' </summary>
    Protected Overrides Sub OnCollectionChanged(ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        If e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
            MakeDefault(CType(e.OldItems(0), AnalysisTemplate).AnalysisType.GetValue, "")
            Save()
        End If
        MyBase.OnCollectionChanged(e)
    End Sub

    ''' <summary>
    ''' With abReplaceExisting False, or when the key is new, the base Add is used, so handling of a
    ''' duplicate key is left to the base dictionary.
    ''' </summary>
    Public Sub Add(ByVal aoTemplate As AnalysisTemplate, ByVal abReplaceExisting As Boolean)
        Dim lsKey As String = aoTemplate.Key.GetValue()
        If abReplaceExisting AndAlso MyBase.ContainsKey(lsKey) Then
            MyBase.Item(lsKey) = aoTemplate
        Else
            MyBase.Add(lsKey, aoTemplate)
        End If
    End Sub

    ''' <summary>
    ''' SingleOrDefault returns Nothing when no template of the type is default and throws if more
    ''' than one is, so callers depend on the one-default-per-type rule.
    ''' </summary>
    Friend Function FindDefaultTemplate(ByVal aiType As eAnalysisType) As AnalysisTemplate
        Return Values.SingleOrDefault(Function(item As AnalysisTemplate) item.IsDefault.GetValue And item.AnalysisType.GetValue() = aiType)
    End Function

    Public Sub Save()
        Write(msFile)
    End Sub

    ''' <summary>
    ''' Only non-original templates are written, one zip entry per template, named by its key.
    ''' </summary>
    Public Sub Write(ByVal asFile As String)
        Dim loStream As IO.FileStream
        Dim loStrmOut As ZipOutputStream = Nothing
        Dim loEntry As ZipEntry
        Try
            ' FileMode.Create truncates any existing file before the entries are written.
            loStream = New IO.FileStream(asFile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
            loStrmOut = New ZipOutputStream(loStream)
            loStrmOut.Password = msKey
            ' Zip64 is turned off here and when reading, which keeps the archive in the plain zip
            ' format.
            loStrmOut.UseZip64 = UseZip64.Off

            For Each loTemplate As AnalysisTemplate In Values.Where(Function(aoItem As AnalysisTemplate) Not aoItem.IsOriginal.GetValue)
                loEntry = New ZipEntry(loTemplate.Key.GetValue())
                loStrmOut.PutNextEntry(loEntry)
                loTemplate.Save(loStrmOut)
            Next
        Catch ex As Exception
            ' Failures are logged and not rethrown, so callers cannot tell whether the save
            ' succeeded.
            Instrumentation.AddException(ex, GetType(AnalysisTemplateCollection))
            'swallow the exception
        Finally
            ' Closing the zip stream also finishes the archive; it is Nothing only when the
            ' FileStream or zip stream could not be created.
            If loStrmOut IsNot Nothing Then
                loStrmOut.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Converts user input sets from the old XML format into templates; Result remains None unless
    ''' the file opens.
    ''' </summary>
    Private Function ImportFromPV2(ByVal asFile As String) As TemplateImportResults
        Dim loRtn As New TemplateImportResults
        Dim loDoc As Xml.XmlDocument = Nothing
        Dim loAnalysis As IAnalysis = Nothing

        Dim loConverter As New Zaldatix2ProjectHelpers
        loRtn.FileUsed = asFile
        If Zaldatix2Helpers.OpenFile(loDoc, asFile) Then
            loConverter.UpdateTemplate(loDoc.DocumentElement)
            ' Only input sets marked as non-original are converted; built-ins come from
            ' AddDefaultTemplates.
            For Each loNode As Xml.XmlNode In loDoc.DocumentElement.SelectNodes("InputSet[@Original='False']")
                loAnalysis = Nothing
                ' Types mapped to Nothing, and types not listed, are skipped: the null-conditional
                ' call yields Nothing, which the If treats as False.
                Select Case CType(loNode.SelectSingleNode("@SetType").InnerText(), eAnalysisType)
                    Case eAnalysisType.CrossCorrelation : loAnalysis = New Analyses.APS.Analysis(False, Nothing)
                    Case eAnalysisType.SegmentedRideStats : loAnalysis = Nothing
                    Case eAnalysisType.PowerSpectralDensity : loAnalysis = New Analyses.PSD.Analysis(False, Nothing)
                    Case eAnalysisType.PrecisionBias : loAnalysis = New Analyses.PB.Analysis(False, Nothing)
                    Case eAnalysisType.ProfilerCertification : loAnalysis = New Analyses.PC.Analysis(False, Nothing)
                    Case eAnalysisType.Profilograph : loAnalysis = New Analyses.PG.Analysis(False, Nothing)
                    Case eAnalysisType.LocalizedRoughness : loAnalysis = Nothing
                    Case eAnalysisType.RideQuality : loAnalysis = New Analyses.RQ.Analysis(False, Nothing)
                    Case eAnalysisType.RollingStraightedge : loAnalysis = New Analyses.RSE.Analysis(False, Nothing)
                    Case eAnalysisType.RideStatsContinuous : loAnalysis = Nothing
                    Case eAnalysisType.SmoothnessAssurance : loAnalysis = New Analyses.SAM.Analysis(New UnitInformation(False, False, Nothing, Nothing), Nothing)
                End Select
                If loAnalysis?.LoadFromPV2(loNode) Then
                    loDoc = loAnalysis.GetXmlDocument
                    loAnalysis.Save(loDoc.DocumentElement.SelectSingleNode("AnalysisProperties"), True)
                    ' Copies the input set's Key, Default, Name and Comments attributes into the
                    ' template properties with IDs 1, 4, 5 and 6.
                    loDoc.SelectSingleNode("AnalysisTemplate/Property[@ID=1]/Value").InnerText = loNode.SelectSingleNode("@Key").InnerText
                    loDoc.SelectSingleNode("AnalysisTemplate/Property[@ID=4]/Value").InnerText = loNode.SelectSingleNode("@Default").InnerText
                    loDoc.SelectSingleNode("AnalysisTemplate/Property[@ID=5]/Value").InnerText = loNode.SelectSingleNode("@Name").InnerText
                    loDoc.SelectSingleNode("AnalysisTemplate/Property[@ID=6]/Value").InnerText = loNode.SelectSingleNode("@Comments").InnerText
                    Dim loTemplate As New AnalysisTemplate(loDoc)
                    loTemplate.IsOriginal.SetValue(False)
                    ' An imported default takes over from the built-in one: the first original
                    ' template of the same type is cleared, and the loop stops there.
                    If loTemplate.IsDefault.GetValue Then
                        For Each loItem As AnalysisTemplate In Values
                            If loItem.AnalysisType.GetValue = loTemplate.AnalysisType.GetValue AndAlso loItem.IsOriginal.GetValue Then
                                loItem.IsDefault.SetValue(False)
                                Exit For
                            End If
                        Next
                    End If

                    ' Replaces any template with the same key, so importing the same file twice
                    ' does not duplicate entries.
                    Add(loTemplate, True)
                    loRtn.ImportedCount += 1
                End If
            Next

            ' The integer count is tested as a Boolean, so any nonzero count triggers a save.
            If loRtn.ImportedCount Then
                Save()
            End If
            loRtn.Result = eImportResult.Success
        End If
        Return loRtn
    End Function

    ''' <summary>
    ''' Reads each zip entry as a template, upgrades its XML to the current layout, and merges it in
    ''' by key.
    ''' </summary>
    Private Function ImportFromPV3(ByVal asFile As String) As TemplateImportResults
        Dim loRtn As New TemplateImportResults
        Dim lbValue As Boolean
        Dim loTemplate As AnalysisTemplate
        loRtn.FileUsed = asFile

        Using loZipFile As New ZipFile(asFile)
            loZipFile.UseZip64 = UseZip64.Off
            loZipFile.Password = msKey
            ' Entries are read by index; each one must be a complete template XML document.
            For liIndex As Long = 0 To loZipFile.Count - 1
                Using loStream As IO.Stream = loZipFile.GetInputStream(liIndex)
                    Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings)
                        Dim loDocument As New Xml.XmlDocument
                        loDocument.Load(loReader)
                        loTemplate = New AnalysisTemplate(loDocument)
                    End Using
                End Using

                ' Originals inside the archive are ignored because the built-in copies loaded at
                ' startup take their place.
                If loTemplate.IsOriginal.GetValue Then Continue For
                'The template is not an original.

                Dim loTemplateNode As Xml.XmlNode = loTemplate.AnalysisNode
                ' lbValue records whether any upgrade reported a change. The PSD result is not
                ' added to it, and the other listed types need no upgrade.
                Select Case loTemplate.AnalysisType.GetValue
                    Case eAnalysisType.PowerSpectralDensity
                        Analyses.PSD.Analysis.UpdateTemplate(loTemplateNode)
                    Case eAnalysisType.Profilograph
                        lbValue = Analyses.PG.Analysis.UpdateTemplate(loTemplateNode) Or lbValue
                    Case eAnalysisType.RideQuality
                        lbValue = Analyses.RQ.Analysis.UpdateTemplate(loTemplateNode) Or lbValue
                    Case eAnalysisType.SmoothnessAssurance
                        lbValue = Analyses.SAM.Analysis.UpdateXml(loTemplateNode) Or lbValue
                    Case eAnalysisType.AutomatedFaulting
                    Case eAnalysisType.APS
                    Case eAnalysisType.OWL
                End Select
                ' As in the old-format import, a default user template clears the default flag of
                ' the matching original.
                If loTemplate.IsDefault.GetValue Then
                    For Each loItem As AnalysisTemplate In Values
                        If loItem.AnalysisType.GetValue = loTemplate.AnalysisType.GetValue AndAlso loItem.IsOriginal.GetValue Then
                            loItem.IsDefault.SetValue(False)
                            Exit For
                        End If
                    Next
                End If

                Add(loTemplate, True)
                loRtn.ImportedCount += 1
            Next
        End Using

        If loRtn.ImportedCount > 0 Then
            ' Rewrites the own file only when an upgrade changed something, and always after
            ' importing from some other file.
            If lbValue OrElse asFile <> msFile Then
                'Save the templates if the user imported any during construction.
                'Pause to allow Windows to close loZipFile so I can access it.
                Threading.Thread.Sleep(100)
                Save()
            End If
        End If
        loRtn.Result = eImportResult.Success
        Return loRtn
    End Function

    ''' <summary>
    ''' Tries older installations newest first and stops at the first file whose result is Success
    ''' or Failed. FileNotFound moves on, so when no file exists the last FileNotFound result is
    ''' returned.
    ''' </summary>
    Public Function ImportFromPrevious() As TemplateImportResults
        Dim loFiles As New ObjectModel.Collection(Of String)
        Dim loRtn As New TemplateImportResults

        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.6\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.5\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.4\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.3\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.2\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.1\Analysis Templates.pvat"))
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.0\Analysis Templates.pv3at"))

        'For ZaldaTix 2.5 - 2.7, deconstruct the InputSet to a Template.
        loFiles.Add(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "The Prisavia Group\ZaldaTix 2.7\InputSets.xml"))

        For Each lsItem As String In loFiles
            loRtn = AddFromFile(lsItem)

            Select Case loRtn.Result
                Case eImportResult.Success, eImportResult.Failed
                    Exit For
            End Select
        Next
        Return loRtn
    End Function

    Public Function AddFromFile(ByVal asFile As String) As TemplateImportResults
        If IO.File.Exists(asFile) Then
            ' A name ending in "pvi" or "xml" is read as the old XML input-set format; any other
            ' name is opened as a password-protected zip archive.
            If asFile.EndsWith("pvi", StringComparison.OrdinalIgnoreCase) OrElse asFile.EndsWith("xml", StringComparison.OrdinalIgnoreCase) Then
                Return ImportFromPV2(asFile)
            Else
                Return ImportFromPV3(asFile)
            End If
        Else
            ' A missing file returns FileNotFound, with FileUsed left Nothing and ImportedCount at
            ' 0.
            Return New TemplateImportResults With {.Result = eImportResult.FileNotFound}
        End If
    End Function

    ''' <summary>
    ''' Sets the default flag for every template of the given type. An empty key makes each original
    ''' the default; otherwise only the template whose key equals asKey is. For example, with
    ''' original O and user templates U1 and U2, key "U2" gives O=False, U1=False, U2=True.
    ''' </summary>
    Public Sub MakeDefault(ByVal aiType As eAnalysisType, ByVal asKey As String)
        ' asKey must not be Nothing, because Length is read directly.
        If asKey.Length = 0 Then
            For Each loItem As AnalysisTemplate In Values
                If loItem.AnalysisType.GetValue = aiType Then
                    loItem.IsDefault.SetValue(loItem.IsOriginal.GetValue)
                End If
            Next
        Else
            For Each loItem As AnalysisTemplate In Values
                If loItem.AnalysisType.GetValue = aiType Then
                    loItem.IsDefault.SetValue(loItem.Key.GetValue = asKey)
                End If
            Next
        End If
    End Sub

    Public Sub ResetTemplates()
        Dim lsKeys As String()

        MyBase.Clear()

        lsKeys = Keys.ToArray
        For Each lsKey As String In lsKeys
            If Me.Item(lsKey).IsOriginal.GetValue Then
                MyBase.Remove(lsKey)
            End If
        Next

        ' Deletes the saved file so that user templates do not reappear at the next start.
        Utility.DeleteFile(msFile)
        AddDefaultTemplates()
    End Sub

    ''' <summary>
    ''' Adds the built-ins without replacing, so keys must not already be present: five from
    ''' embedded resources and seven from each analysis's CreateTemplateXml.
    ''' </summary>
    Private Sub AddDefaultTemplates()
        Dim loAssembly As Reflection.Assembly = GetType(AnalysisTemplateCollection).Assembly

        AddFromAssembly(loAssembly, "ZaldaTix.Common.AnalysisAFM.xml")
        AddFromAssembly(loAssembly, "ZaldaTix.Common.AnalysisAPS.xml")
        AddFromAssembly(loAssembly, "ZaldaTix.Common.AnalysisOWL.xml")
        AddFromAssembly(loAssembly, "ZaldaTix.Common.AnalysisPCM.xml")
        AddFromAssembly(loAssembly, "ZaldaTix.Common.AnalysisRQ.xml")
        Add(New AnalysisTemplate(Analyses.PB.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.PG.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.PSD.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.RSE.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.SAM.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.CW.Analysis.CreateTemplateXml()), False)
        Add(New AnalysisTemplate(Analyses.Screener.Analysis.CreateTemplateXml()), False)
    End Sub

    ''' <summary>
    ''' Runs once, after user templates are loaded, for each of the twelve listed types.
    ''' </summary>
    Private Sub EnsureDefaultsExist()
        EnsureDefaultExists(eAnalysisType.OWL)
        EnsureDefaultExists(eAnalysisType.AutomatedFaulting)
        EnsureDefaultExists(eAnalysisType.CurlAndWarp)
        EnsureDefaultExists(eAnalysisType.APS)
        EnsureDefaultExists(eAnalysisType.PowerSpectralDensity)
        EnsureDefaultExists(eAnalysisType.PrecisionBias)
        EnsureDefaultExists(eAnalysisType.ProfilerCertification)
        EnsureDefaultExists(eAnalysisType.Profilograph)
        EnsureDefaultExists(eAnalysisType.RideQuality)
        EnsureDefaultExists(eAnalysisType.RollingStraightedge)
        EnsureDefaultExists(eAnalysisType.Screener)
        EnsureDefaultExists(eAnalysisType.SmoothnessAssurance)
    End Sub

    Private Sub EnsureDefaultExists(ByVal aType As eAnalysisType)
        ' Only when no template of the type is default is the original promoted. Single throws
        ' unless exactly one original of that type exists, so each listed type needs exactly one
        ' built-in template.
        If Values.None(Function(item As AnalysisTemplate) item.AnalysisType.GetValue = aType AndAlso item.IsDefault.GetValue) Then
            Values.Single(Function(item As AnalysisTemplate) item.AnalysisType.GetValue = aType AndAlso item.IsOriginal.GetValue).IsDefault.SetValue(True)
        End If
    End Sub

    ''' <summary>
    ''' None is the zero value, so a TemplateImportResults that was never assigned a result reports
    ''' None.
    ''' </summary>
    Public Enum eImportResult
        None
        FileNotFound
        Success
        Failed
    End Enum

    ''' <summary>
    ''' A value type, so a copy returned to the caller is independent of the instance the import
    ''' methods filled in.
    ''' </summary>
    Public Structure TemplateImportResults
        Public Property FileUsed As String
        Public Property Result As eImportResult
        Public Property ImportedCount As Integer
    End Structure

End Class
