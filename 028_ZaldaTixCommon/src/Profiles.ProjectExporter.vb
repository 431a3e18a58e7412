' Copies a project into a new file and cuts the copy down to the chosen content. Each export
' writes the source project to the target file under a fresh GUID. It then loads that file into a
' project made by the factory and edits it there, so the source project is left as it was. One
' export keeps only the listed files. The other removes every file and adds chosen sections of one
' data file as new files. Both save the copy once editing ends, even when a step failed.
Option Infer On

Imports LORDATIX.Profiles

Public Class ProjectExporter
    Private ReadOnly _projectFactory As ProjectFactory

    Public Sub New(aProjectFactory As ProjectFactory)
        _projectFactory = aProjectFactory
    End Sub

    ''' <summary>
    ''' Returns False when the write fails or the copy does not load, because the function result
    ''' then keeps its default value.
    ''' </summary>
    Public Function ExportFilesToProject(aProject As Project,
                                         asFilename As String,
                                         asFileKeys As ObjectModel.ReadOnlyCollection(Of String)) As Boolean
        If aProject.Write(asFilename,
                          CreateGUID()) Then
            Using moProjectExport As Project = _projectFactory.Create(False)
                moProjectExport.Load(asFilename)
                If moProjectExport.Loaded Then
                    ' A copy that keeps every file needs no removal and is exported as it is.
                    ExportFilesToProject = True
                    ' Keys are copied to an array first, so removing files does not disturb the
                    ' enumeration. The first failed removal stops the loop and becomes the result.
                    For Each lkey As String In moProjectExport.Files.AsReadOnlyDictionary.Keys.Reverse.ToArray
                        If Not asFileKeys.Contains(lkey) Then
                            ExportFilesToProject = moProjectExport.Files.Remove(lkey)
                            If Not ExportFilesToProject Then
                                Exit For
                            End If
                        End If
                    Next
                    moProjectExport.Save()
                End If
            End Using
        End If
    End Function

    Public Function ExportSectionsToProject(aProject As Project,
                                            asFilename As String,
                                            aoFile As DataFile,
                                            asSectionKeys As IEnumerable(Of String)) As Boolean
        Dim lbIsSuccessful As Boolean
        If aProject.Write(asFilename, CreateGUID()) Then
            Using moProjectExport As Project = _projectFactory.Create(False)
                moProjectExport.Load(asFilename)
                If moProjectExport.Loaded Then
                    ' Empties the copy. lbIsSuccessful holds the outcome of the last removal until
                    ' a section step sets it to False.
                    For Each lkey As String In moProjectExport.Files.AsReadOnlyDictionary.Keys.Reverse.ToArray
                        lbIsSuccessful = moProjectExport.Files.Remove(lkey)
                        If Not lbIsSuccessful Then
                            Exit For
                        End If
                    Next

                    For Each lsKey As String In asSectionKeys
                        Using loStream As New System.IO.MemoryStream
                            Dim loWriter As New LORDATIX.Profiles.IO.WriterHelpers(New DataFileProcessor)
                            Try
                                If loWriter.WriteSectionAsFile(aoFile, lsKey, loStream) Then
                                    ' Writing leaves the stream at its end, so it is rewound
                                    ' before the copy reads it as a new file. That file is then
                                    ' named after its section.
                                    loStream.Position = 0
                                    moProjectExport.AddFile(loStream).Name = aoFile.Sections(lsKey).Name
                                Else
                                    lbIsSuccessful = False
                                    Exit For
                                End If
                            Catch lException As Exception
                                Instrumentation.AddException(lException, GetType(ProjectExporter))
                                lbIsSuccessful = False
                                Exit For
                            End Try
                        End Using
                    Next
                    moProjectExport.Save()
                End If
            End Using
            Return lbIsSuccessful
        Else
            Return False
        End If
    End Function
End Class
