' Backs a report-creation screen. It holds the chosen output folder and report type, and picks a
' report generator in the constructor from the project's current view and, for analyses, the
' selected analysis type. It exposes enable flags that listeners track through PropertyChanged.
' The expected order is: construct with a project, set the folder and then the report, and call
' CreateReport to fill Results. After that, IsOutputFileSelected or RefreshControlStates sets
' OpenFileEnabled. OpenReport and OpenSelectedFolder pass paths to the shell and report success as
' a Boolean.
#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ZaldaTix.Reports

#End Region ' Imports

Friend NotInheritable Class ReportingVM
    Implements INotifyPropertyChanged

#Region " Fields "

    Private _selectedFolder As String

    Private _selectedReport As eReportType

    Private _createEnabled As Boolean

    Private _outputFileSelected As Boolean

    Private _openFileEnabled As Boolean

    Private _openFolderEnabled As Boolean

    Private _results As ReportResults

    Private _reportGenerator As ReportGenerator

#End Region ' Fields

#Region " Properties "

#Region " Event Implementation "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region ' Event Implementation

    Public Property SelectedFolder As String
        Get
            Return _selectedFolder
        End Get
        Set(ByVal value As String)
            ' VB string inequality treats Nothing and an empty string as equal. Assigning the
            ' current value skips the workspace update, the folder check and the notification.
            If _selectedFolder <> value Then
                _selectedFolder = value
                Common.Workspace.DialogPath = _selectedFolder
                ' OpenFolderEnabled is only recomputed here, so it stays False while the typed
                ' path names no existing directory.
                OpenFolderEnabled = IO.Directory.Exists(Me.SelectedFolder)
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property SelectedReport As eReportType
        Get
            Return _selectedReport
        End Get
        Set(ByVal value As eReportType)
            _selectedReport = value
            ' CreateEnabled is only evaluated when a report is chosen, so the folder should
            ' already be set. For example, choosing a report while SelectedFolder is Nothing gives
            ' False, because Directory.Exists is false for Nothing. SelectedReport raises no
            ' notification of its own; only CreateEnabled's setter does.
            Me.CreateEnabled = (value <> eReportType.None) AndAlso IO.Directory.Exists(Me.SelectedFolder)
        End Set
    End Property

    Public Property CreateEnabled As Boolean
        Get
            Return _createEnabled
        End Get
        Set(ByVal value As Boolean)
            ' There is no equality check, so every assignment raises PropertyChanged, even when
            ' the value is unchanged.
            _createEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property IsOutputFileSelected As Boolean
        Get
            Return Me._outputFileSelected
        End Get
        Set(ByVal value As Boolean)
            ' The setter raises no notification itself. A real change only recomputes
            ' OpenFileEnabled, which does notify.
            If Me._outputFileSelected <> value Then
                Me._outputFileSelected = value
                Me.RefreshControlStates()
            End If
        End Set
    End Property

    Public Property OpenFileEnabled As Boolean
        Get
            Return _openFileEnabled
        End Get
        Set(ByVal value As Boolean)
            _openFileEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public Property OpenFolderEnabled As Boolean
        Get
            Return Me._openFolderEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._openFolderEnabled = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Holds Nothing until CreateReport runs, and each CreateReport call replaces it.
    ''' </summary>
    Friend Property Results As ReportResults
        Get
            Return _results
        End Get
        Private Set(ByVal value As ReportResults)
            _results = value
        End Set
    End Property

    Friend Property ReportGenerator As ReportGenerator
        Get
            Return _reportGenerator
        End Get
        Private Set(ByVal value As ReportGenerator)
            _reportGenerator = value
        End Set
    End Property

    Private Property Project As Common.Project

#End Region ' Properties

#Region " Private Methods "

    ''' <summary>
    ''' CallerMemberName fills in the calling property's name. A call from the CreateEnabled setter,
    ''' for example, raises the event with "CreateEnabled".
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region ' Private Methods

#Region " Friend Methods "

    Friend Sub CreateReport()
        ' ReportGenerator is only assigned for the Viewer view and the listed analysis types. In
        ' any other case this call has no generator to use.
        Me.Results = Me.ReportGenerator.CreateReport(Me.Project, Me.SelectedReport, Me.SelectedFolder)
    End Sub

    ''' <summary>
    ''' aiIndex indexes Results.Files. Any exception, such as an index out of range, Results still
    ''' being Nothing, or the shell failing to open the file, is swallowed and returns False.
    ''' </summary>
    Friend Function OpenReport(ByVal aiIndex As Integer) As Boolean
        Try
            Process.Start(Me.Results.Files(aiIndex))
            Return True
        Catch
            Return False
        End Try
    End Function

    Friend Function OpenSelectedFolder() As Boolean
        Try
            ' The folder path goes straight to the shell. Any failure, including a folder that no
            ' longer exists, returns False.
            Process.Start(Me.SelectedFolder)
            Return True
        Catch
            Return False
        End Try
    End Function

    Friend Sub RefreshControlStates()
        ' Reads Results.Result, so CreateReport must have filled Results before this runs or
        ' before IsOutputFileSelected changes.
        Me.OpenFileEnabled = (Me.Results.Result = eReportStatus.Success) AndAlso Me.IsOutputFileSelected
    End Sub

#End Region ' Friend Methods

#Region " Construction "

    Friend Sub New(ByVal aoProject As Common.Project)
        Me.Project = aoProject
        ' The generator is chosen once here. A later change to the project's view or analysis does
        ' not replace it.
        Select Case Me.Project.CurrentView.GetValue()
            Case Common.eProjectView.Viewer
                Me.ReportGenerator = New ViewerGenerator()
            ' The Home and Editor views deliberately leave ReportGenerator as Nothing.
            Case Common.eProjectView.Home, Common.eProjectView.Editor

            Case Common.eProjectView.Analysis
                ' Each analysis type maps to its own generator class. A type not listed leaves
                ' ReportGenerator as Nothing.
                Select Case Me.Project.SelectedAnalysis.GetValue()
                    Case Common.eAnalysisType.APS
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.APS.APSGenerator
                    Case Common.eAnalysisType.AutomatedFaulting
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.AFM.AFMGenerator
                    Case Common.eAnalysisType.CurlAndWarp
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.CW.Generator
                    Case Common.eAnalysisType.OWL
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.OWL.OWLGenerator
                    Case Common.eAnalysisType.PowerSpectralDensity
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.PSD.PSDGenerator
                    Case Common.eAnalysisType.PrecisionBias
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.PB.PBGenerator
                    Case Common.eAnalysisType.ProfilerCertification
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.PC.PCGenerator
                    Case Common.eAnalysisType.Profilograph
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.PG.PGGenerator
                    Case Common.eAnalysisType.RideQuality
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.RQ.RQGenerator
                    Case Common.eAnalysisType.RollingStraightedge
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.RSE.RSEGenerator
                    Case Common.eAnalysisType.Screener
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.Screener.Generator
                    Case Common.eAnalysisType.SmoothnessAssurance
                        Me.ReportGenerator = New ZaldaTix.Reports.Analyses.SAM.SAMGenerator
                    Case Else
                        ' do not create a report generator now, Case will default thereafter.
                End Select
        End Select
    End Sub

#End Region ' Construction

End Class
