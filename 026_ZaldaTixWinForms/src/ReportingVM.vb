' Holds the state behind the reporting form and picks a report generator once, in the constructor,
' from the project's current view and, for the analysis view, from the selected analysis type. The
' form binds to the public properties, and the folder, CreateEnabled and OpenFileEnabled setters
' raise PropertyChanged. CreateReport stores the generator's output in Results, and OpenReport
' launches one of the files it lists. RefreshControlStates reads Results, so the output-file
' selection is only meaningful after CreateReport has run.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ZaldaTix.Reports
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
    ''' <summary>
    ''' View Model for the Reporting form
    ''' provides a view into the properties of an Object
    ''' Conversion of strong typed model data to string friendly data (if needed)
    ''' </summary>
    Friend NotInheritable Class ReportingVM

        Implements INotifyPropertyChanged

        ''' <summary>
        ''' The Editor view, RideStatsContinuous and any unlisted view or analysis type leave
        ''' ReportGenerator as Nothing, because no case assigns it.
        ''' </summary>
        Friend Sub New(ByVal poProject As Common.Project)
            Project = poProject

            'Based on the project state, create objects in here 
            Dim lePrevState As eProjectView
            ' GetValue is cast explicitly because Option Strict forbids an implicit narrowing to
            ' the enum.
            lePrevState = CType(Project.CurrentView.GetValue, eProjectView)

            Select Case lePrevState
                Case eProjectView.Viewer
                    ReportGenerator = New ViewerGenerator
                Case eProjectView.Editor

                Case eProjectView.Analysis
                    Dim loAnalysisType As AnalysisType.eAnalysisType = Project.SelectedAnalysis.GetValue

                    'Based on analysis type, create objects in here 
                    Select Case loAnalysisType
                        Case AnalysisType.eAnalysisType.APS
                            ReportGenerator = New Analyses.APSGenerator
                        Case AnalysisType.eAnalysisType.AutomatedFaulting
                            ReportGenerator = New Analyses.AFMGenerator
                        Case AnalysisType.eAnalysisType.OWL
                            ReportGenerator = New Analyses.OWLGenerator
                        Case AnalysisType.eAnalysisType.PowerSpectralDensity
                            ReportGenerator = New Analyses.PSDGenerator
                        Case AnalysisType.eAnalysisType.PrecisionBias
                            ReportGenerator = New Analyses.PBGenerator
                        Case AnalysisType.eAnalysisType.ProfilerCertification
                            ReportGenerator = New Analyses.PCGenerator
                        Case AnalysisType.eAnalysisType.Profilograph
                            ReportGenerator = New Analyses.PGGenerator
                        Case AnalysisType.eAnalysisType.RideQuality
                            ReportGenerator = New Analyses.RQGenerator
                        Case AnalysisType.eAnalysisType.RollingStraightedge
                            ReportGenerator = New Analyses.RSEGenerator
                        Case AnalysisType.eAnalysisType.SmoothnessAssurance
                            ReportGenerator = New Analyses.SAMGenerator

                        Case AnalysisType.eAnalysisType.RideStatsContinuous
                            'Do Nothing

                        Case Else
                            'Do nothing.
                    End Select
                Case Else
                    'Do nothing
            End Select

        End Sub

#Region "Events"

        ''' <summary>
        ''' When a property changes on this control notify anyone listening
        ''' </summary>
        ''' <param name="psProp"></param>
        ''' <remarks></remarks>
        Private Sub NotifyPropertyChanged(<CallerMemberName> Optional psProp As String = Nothing)
            ' CallerMemberName fills psProp with the calling member's name, so a call from the
            ' CreateEnabled setter raises the event for "CreateEnabled".
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(psProp))
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler _
            Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Exposed Properties"

        Private mbCreateEnabled As Boolean
        ''' <summary>
        ''' The setter acts only when the value differs, so setting the same folder twice raises one
        ''' notification. It also stores the folder as the application's DialogPath, so later file
        ''' dialogs open there.
        ''' </summary>
        Public Property SelectedFolder As String

            Set(ByVal value As String)
                'If they are not the same then store the new value
                If mesSelectedFolder <> value Then
                    'Store the value
                    mesSelectedFolder = value

                    'Change the current default folder to this folder.
                    Common.Application.DialogPath = mesSelectedFolder

                    NotifyPropertyChanged()
                End If
            End Set

            Get
                Return mesSelectedFolder
            End Get
        End Property
        Private mesSelectedFolder As String

        ''' <summary>
        ''' This property raises no change event of its own. It drives CreateEnabled instead: None
        ''' gives False, and any other report type gives True, and that setter raises the
        ''' notification.
        ''' </summary>
        Public Property SelectedReport As eReportType
            Set(ByVal value As eReportType)
                mReportType = value
                If value = eReportType.None Then
                    CreateEnabled = False
                Else
                    CreateEnabled = True
                End If
            End Set
            Get
                Return mReportType
            End Get
        End Property
        Private mReportType As eReportType

        ''' <summary>
        ''' Every set raises PropertyChanged, even when the value is unchanged.
        ''' </summary>
        Public Property CreateEnabled As Boolean
            Set(ByVal value As Boolean)
                mbCreateEnabled = value

                NotifyPropertyChanged()
            End Set
            Get
                Return mbCreateEnabled
            End Get
        End Property

        ''' <summary>
        ''' This property raises no event of its own. A real change recomputes OpenFileEnabled
        ''' through RefreshControlStates.
        ''' </summary>
        Public Property IsOutputFileSelected As Boolean

            Set(ByVal value As Boolean)
                If mbFinalFileSelected <> value Then
                    mbFinalFileSelected = value
                    RefreshControlStates()
                End If
            End Set

            Get
                Return mbFinalFileSelected
            End Get
        End Property
        Private mbFinalFileSelected As Boolean

        ''' <summary>
        ''' This value is written by RefreshControlStates rather than directly by the form.
        ''' </summary>
        Public Property OpenFileEnabled As Boolean
            Set(ByVal value As Boolean)
                mbOpenFileEnabled = value

                NotifyPropertyChanged()
            End Set
            Get
                Return mbOpenFileEnabled
            End Get
        End Property
        Private mbOpenFileEnabled As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' The private setter means only CreateReport replaces this value.
        ''' </summary>
        Friend Property Results As ReportResults
            Get
                Return moResults
            End Get
            Private Set(ByVal value As ReportResults)
                moResults = value
            End Set
        End Property
        Private moResults As ReportResults

        ''' <summary>
        ''' This property is assigned only in the constructor.
        ''' </summary>
        Friend Property ReportGenerator As ReportGenerator
            Get
                Return moReportGenerator
            End Get
            Private Set(ByVal value As ReportGenerator)
                moReportGenerator = value
            End Set
        End Property
        Private moReportGenerator As ReportGenerator

#End Region

#Region "Private Properties"

        Private Property Project As Common.Project

#End Region

        ''' <summary>
        ''' The generator receives the project, the selected report type and the selected folder.
        ''' Its output replaces any previous Results.
        ''' </summary>
        Friend Sub CreateReport()

            Results = ReportGenerator.CreateReport(Project, SelectedReport, SelectedFolder)

        End Sub

        ''' <summary>
        ''' liIndex selects an entry of Results.Files, and Process.Start opens it with the program
        ''' associated with the file type. Any exception, such as a bad index or a missing file, is
        ''' logged and turned into False instead of propagating.
        ''' </summary>
        Friend Function OpenReport(ByVal liIndex As Integer) As Boolean
            Dim lbReturn As Boolean

            Try
                Process.Start(Results.Files(liIndex))
                lbReturn = True
            Catch ex As Exception
                Common.Application.EventLog.AddError(ex)
                lbReturn = False
            End Try

            Return lbReturn
        End Function

        ''' <summary>
        ''' The result is True only when the last report succeeded and an output file is selected.
        ''' For example, Success with no selection gives False, and a selection after a failed
        ''' report also gives False.
        ''' </summary>
        Friend Sub RefreshControlStates()
            OpenFileEnabled = Results.Result = eReportStatus.Success AndAlso _
                                          IsOutputFileSelected
        End Sub

    End Class

End Namespace
