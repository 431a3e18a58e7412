' Holds the user's settings in memory and moves them to and from an XML file with XmlSerializer.
' LoadOptions tries several settings folders in a fixed order and deserializes the first readable
' file through LoadFromPV3. If none loads, it builds a fresh instance, and in both cases it then
' applies upgrade steps and fills empty lists with defaults before returning. Setters and a few
' methods record what changed in a private list. Save writes the whole object, then raises
' OptionChanged once per recorded entry and empties the list. CurrentChartTemplate relies on
' LoadOptions having filled the template list.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Imports LORDATIX.UI.Win.Extensions
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common.Analyses.Grinding

''' <summary>
''' This class represents the Options defined by the user.
''' </summary>
<Serializable()>
Public NotInheritable Class Options
    ''' <summary>
    ''' Save stamps this into Version, and LoadOptions runs one upgrade step for each threshold
    ''' below it (3 and 4), so raising it needs a matching step there.
    ''' </summary>
    Private Const CurrentVersion As Integer = 4

    ''' <summary>
    ''' Friend, so only code in this assembly can handle it; Save raises it once for every entry in
    ''' the change list, after attempting the write.
    ''' </summary>
    Friend Event OptionChanged(ByVal Value As eOption)

    ''' <summary>
    ''' Setting SelectedAnalyses = 5 leaves the value 4 unused, and AutoRecover and
    ''' CurrentChartTemplate follow as 6 and 7.
    ''' </summary>
    Public Enum eOption
        None
        DigitGrouping
        Metric
        ShowOnline
        SelectedAnalyses = 5
        AutoRecover
        CurrentChartTemplate
    End Enum

#Region "Save Options"

    ''' <summary>
    ''' Returns the file path where the Options has been saved.
    ''' </summary>
    Private ReadOnly Property msFile As String = Path.Combine(Workspace.LocalAppDataPath, "Options.xml")

    'not for the UI. used for version tracking
    Public Property Version As Integer

#Region "Chart Options"
    ''' <summary>
    ''' Get-only, so XmlSerializer fills it by adding items to the existing instance; LoadOptions
    ''' adds the two default templates only when it is still empty after loading.
    ''' </summary>
    Public ReadOnly Property ChartColorTemplates As New Collection(Of ChartTemplate)
    ''' <summary>
    ''' Zero-based index read by CurrentChartTemplate; nothing in this class keeps it inside the
    ''' range of ChartColorTemplates.
    ''' </summary>
    Public Property CurrentChartTemplateIndex As Integer
    ''' <summary>
    ''' LoadOptions seeds five factory grinders whenever this is empty after loading, so an emptied
    ''' list is refilled on the next start.
    ''' </summary>
    Public ReadOnly Property CustomGrinders As New Collection(Of Grinder)

    Public Property UseAltChartTemplateForPrinting As Boolean = True

#End Region

#Region "file options"
    ''' <summary>
    ''' The empty default fails Directory.Exists in LoadOptions and is replaced there by the My
    ''' Documents folder.
    ''' </summary>
    Public Property DefaultProjectPath As String = ""
    ''' <summary>
    ''' If this names an analysis missing from SelectedAnalyses after loading, LoadOptions replaces
    ''' it with the first selected one.
    ''' </summary>
    Public Property DefaultAnalysis As eAnalysisType = eAnalysisType.RideQuality
    Public Property DefaultFileType As LORDATIX.Profiles.FileType.eFileType = LORDATIX.Profiles.FileType.eFileType.ERD
    ''' <summary>
    ''' CleanRecentProjects drops entries whose file no longer exists, and it runs at the end of
    ''' every LoadOptions.
    ''' </summary>
    Public ReadOnly Property RecentProjects As New Collection(Of String)

#End Region

#Region "flag options"
    Public Property FirstStart As Boolean = True

#End Region

#Region "ui options"
    Public Property ViewerWidth As Integer = 300
    Public Property SelectedMapProvider As String = "AzureBaseRoad"
    Public Property MainWindowMaximized As Boolean

#End Region

#Region "startup options"

    Public Property AllowAnalytics As Boolean = True

#End Region

#Region "Registry based Options"
    ''' <summary>
    ''' Changes recorded since the last Save, in order; repeats are allowed, e.g. switching
    ''' UseMetric on and then off before saving adds Metric twice, so handlers can see the same
    ''' option more than once.
    ''' </summary>
    Private ReadOnly moChangedOptions As New List(Of eOption)

    ''' <summary>
    ''' Private, so XmlSerializer skips it and the record never reaches the file.
    ''' </summary>
    Private ReadOnly Property ChangedOptions As IList(Of eOption)
        Get
            Return moChangedOptions
        End Get
    End Property

    Public ReadOnly Property CurrentChartTemplate As ChartTemplate
        Get
            ' Throws ArgumentOutOfRangeException when the index is outside the list, for example
            ' an index of 2 with only the two default templates.
            Return ChartColorTemplates(CurrentChartTemplateIndex)
        End Get
    End Property

    ''' <summary>
    ''' Get-only, so XmlSerializer adds loaded items into the current moSelectedAnalyses;
    ''' SetAvailableAnalyses can swap that field for another collection instance.
    ''' </summary>
    Public ReadOnly Property SelectedAnalyses As Collection(Of eAnalysisType)
        Get
            Return moSelectedAnalyses
        End Get
    End Property

    ''' <summary>
    ''' Adopts the incoming collection itself, not a copy, only when the count differs or some
    ''' incoming value is not already selected. Example: current {PowerSpectralDensity, RideQuality}
    ''' with incoming {RideQuality, PowerSpectralDensity} keeps the old instance and records
    ''' nothing. Incoming {PowerSpectralDensity, APS} is adopted and records SelectedAnalyses.
    ''' </summary>
    Public Sub SetAvailableAnalyses(aoValues As Collection(Of eAnalysisType))
        ' A count mismatch alone counts as a change, so the member check is skipped.
        If SelectedAnalyses.Count <> aoValues.Count Then
            ChangedOptions.Add(eOption.SelectedAnalyses)
            moSelectedAnalyses = aoValues
            Return
        End If

        ' With equal counts, one value absent from the current selection is enough; the loop stops
        ' at the first such value.
        For Each l As eAnalysisType In aoValues
            If Not SelectedAnalyses.Contains(l) Then
                ChangedOptions.Add(eOption.SelectedAnalyses)
                moSelectedAnalyses = aoValues
                Return
            End If
        Next
    End Sub


    ''' <summary>
    ''' The initializer gives every instance, including one created by XmlSerializer, an empty
    ''' selection before any items are added.
    ''' </summary>
    Private moSelectedAnalyses As New Collection(Of eAnalysisType)


    ''' <summary>
    ''' Seeded from the current system region when the instance is built; a loaded file overwrites
    ''' it through the UseMetric setter, which records a change, so LoadOptions clears the change
    ''' list afterwards.
    ''' </summary>
    Private mbMetric As Boolean = RegionInfo.CurrentRegion.IsMetric
    ''' <summary>
    ''' Determines if Options uses Metric
    ''' </summary>
    Public Property UseMetric As Boolean
        Get
            Return mbMetric
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change is recorded, so assigning the same value leaves nothing for Save
            ' to announce.
            If mbMetric <> value Then
                ChangedOptions.Add(eOption.Metric)
                mbMetric = value
            End If
        End Set
    End Property

    Public Property WindowBounds As Rectangle

    Private mbShowOnlineOnStartPage As Boolean = True
    ''' <summary>
    ''' Determines if Online is visible
    ''' </summary>
    Public Property ShowOnlineOnStartPage As Boolean
        Get
            Return mbShowOnlineOnStartPage
        End Get
        Set(ByVal value As Boolean)
            ' Same rule as UseMetric: assigning an unchanged value records nothing.
            If mbShowOnlineOnStartPage <> value Then
                ChangedOptions.Add(eOption.ShowOnline)
                mbShowOnlineOnStartPage = value
            End If
        End Set
    End Property

#End Region

#End Region

#Region "PV3 Options Methods"
    ''' <summary>
    ''' Loads the older version of the Options file.
    ''' </summary>
    Private Shared Function LoadFromPV3(ByRef aoOptions As Options, ByVal asFile As String) As Boolean
        ' aoOptions is assigned only after a successful deserialize; on any failure it keeps the
        ' caller's value, and the exception is logged rather than thrown.
        If Not File.Exists(asFile) Then Return False
        Try
            Dim oSerializer As New XmlSerializer(GetType(Options))
            ' Opened read-only, so probing a candidate file never alters it.
            Using oFS As New FileStream(asFile, FileMode.Open, FileAccess.Read)
                Dim oSet As New XmlReaderSettings
                ' Makes the reader skip whitespace-only text, such as indentation, while
                ' deserializing.
                oSet.IgnoreWhitespace = True
                Using oReader As XmlReader = XmlReader.Create(oFS, oSet)
                    aoOptions = CType(oSerializer.Deserialize(oReader), Options)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Instrumentation.AddException(ex, GetType(Options))
            Return False
        End Try
    End Function
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Loads the Options.
    ''' </summary>
    Public Shared Function LoadOptions() As Options
        ' Each candidate below is tried only while nothing has loaded, so the first readable file
        ' in this order wins and later folders are never read.
        Dim oOptions As Options = Nothing
        Dim sOptionFile As String
        Dim bLoaded As Boolean

        If bLoaded = False Then
            ' The first candidate is under the local application data folder; every later one is
            ' under roaming application data.
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "The Prisavia Group\ZaldaTix 4.0"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        If bLoaded = False Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 4.0"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        If bLoaded = False Then
            ' pv3.6
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.6"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        If bLoaded = False Then
            ' PV3.5
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.5"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        If bLoaded = False Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.4"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        If Not bLoaded Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.3"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                End If
            End If
        End If

        ' From here on, a file found in an older folder gets analyses appended to its loaded
        ' selection: one here, two for the next folder, three for the last. Collection does not
        ' reject values already present.
        If Not bLoaded Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.2"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                    oOptions.SelectedAnalyses.Add(eAnalysisType.APS)
                End If
            End If
        End If

        If Not bLoaded Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.1"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                    oOptions.SelectedAnalyses.Add(eAnalysisType.OWL)
                    oOptions.SelectedAnalyses.Add(eAnalysisType.APS)
                End If
            End If
        End If

        If Not bLoaded Then
            sOptionFile = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "The Prisavia Group\ZaldaTix 3.0"), "Options.xml")
            If File.Exists(sOptionFile) Then
                If LoadFromPV3(oOptions, sOptionFile) Then
                    bLoaded = True
                    oOptions.SelectedAnalyses.Add(eAnalysisType.AutomatedFaulting)
                    oOptions.SelectedAnalyses.Add(eAnalysisType.OWL)
                    oOptions.SelectedAnalyses.Add(eAnalysisType.APS)
                End If
            End If
        End If

        ' With no readable file, a new instance gets the current version, so the upgrade steps
        ' below add nothing, and its empty selection later receives the full default list.
        If Not bLoaded Then
            oOptions = New Options()
            oOptions.Version = CurrentVersion
        End If

        ' A default of SmoothnessAssurance becomes APS, which still has to be in SelectedAnalyses
        ' or the fallback below replaces it.
        If oOptions.DefaultAnalysis = eAnalysisType.SmoothnessAssurance Then
            oOptions.DefaultAnalysis = eAnalysisType.APS
        End If

        ' Directory.Exists returns False for an empty or missing path, which covers both a fresh
        ' instance and a folder that has since gone.
        If Not Directory.Exists(oOptions.DefaultProjectPath) Then
            oOptions.DefaultProjectPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        ' A file with no Version element loads as 0 and takes both steps. Worked example: such a
        ' file found in the last folder gains AutomatedFaulting, OWL and APS there, then
        ' CurlAndWarp here and Screener next, five additions in all.
        If oOptions.Version < 3 Then
            'version was not saved in options earlier (until 3.4.2 releases after 2021)
            oOptions.SelectedAnalyses.Add(eAnalysisType.CurlAndWarp)
        End If

        ' Version is not restamped here; only Save writes CurrentVersion, so until the options are
        ' saved these steps are applied again on each load to what the file holds.
        If oOptions.Version < 4 Then
            'version was not saved in options earlier (until 3.4.2 releases after 2021)
            oOptions.SelectedAnalyses.Add(eAnalysisType.Screener)
        End If

        'If there is no options loaded, but other registry setting changed assume defaults on file loaded options
        oOptions.ChangedOptions.Clear()

        ' Runs after the change list is cleared, so seeding defaults records no change; a fresh
        ' instance ends with two templates and index 0 selects "Default".
        If oOptions.ChartColorTemplates.Count = 0 Then
            oOptions.AddDefaultChartTemplates()
        End If

        If oOptions.CustomGrinders.Count = 0 Then
            oOptions.CustomGrinders.Add(GrinderFactory.Create18Foot())
            oOptions.CustomGrinders.Add(GrinderFactory.Create20Foot())
            oOptions.CustomGrinders.Add(GrinderFactory.Create25Foot())
            oOptions.CustomGrinders.Add(GrinderFactory.CreateBumpGrinderRetracted())
            oOptions.CustomGrinders.Add(GrinderFactory.CreateBumpGrinderExtended())
        End If

        ' Any selection still empty here, fresh or loaded, gets all twelve analyses, which also
        ' guarantees that the read of index 0 below finds an item.
        If oOptions.SelectedAnalyses.Count = 0 Then
            oOptions.SelectedAnalyses.Add(eAnalysisType.PowerSpectralDensity)
            oOptions.SelectedAnalyses.Add(eAnalysisType.Profilograph)
            oOptions.SelectedAnalyses.Add(eAnalysisType.RollingStraightedge)
            oOptions.SelectedAnalyses.Add(eAnalysisType.PrecisionBias)
            oOptions.SelectedAnalyses.Add(eAnalysisType.RideQuality)
            oOptions.SelectedAnalyses.Add(eAnalysisType.ProfilerCertification)
            oOptions.SelectedAnalyses.Add(eAnalysisType.SmoothnessAssurance)
            oOptions.SelectedAnalyses.Add(eAnalysisType.AutomatedFaulting)
            oOptions.SelectedAnalyses.Add(eAnalysisType.OWL)
            oOptions.SelectedAnalyses.Add(eAnalysisType.APS)
            oOptions.SelectedAnalyses.Add(eAnalysisType.CurlAndWarp)
            oOptions.SelectedAnalyses.Add(eAnalysisType.Screener)
        End If

        ' Example: a fresh instance keeps RideQuality because the default list contains it; a
        ' loaded one whose default is not selected takes SelectedAnalyses(0).
        If Not oOptions.SelectedAnalyses.Contains(oOptions.DefaultAnalysis) Then
            oOptions.DefaultAnalysis = oOptions.SelectedAnalyses(0)
        End If

        ' Pruning on every load keeps paths to deleted files out of the returned list.
        oOptions.CleanRecentProjects()
        Return oOptions
    End Function

#End Region

    ''' <summary>
    ''' Editing the template returned by CurrentChartTemplate goes through no setter in this class,
    ''' so this method is how such an edit gets announced by the next Save.
    ''' </summary>
    Public Sub MarkCurrentChartTemplateChanged()
        ChangedOptions.Add(eOption.CurrentChartTemplate)
    End Sub

#Region "Chart Template"
    ''' <summary>
    ''' Builds two templates, each with fifteen line styles and a new key, using the system message
    ''' box font for axes and legends. They are appended, and LoadOptions calls this only when the
    ''' list is empty.
    ''' </summary>
    Private Sub AddDefaultChartTemplates()
        Dim oTemplate As ChartTemplate
        'user default font is Arial 10, makes an unbearable chart font
        Dim oFont = SystemFonts.MessageBoxFont

        'classic
        oTemplate = New ChartTemplate
        oTemplate.BackgroundColor = Color.OldLace
        oTemplate.Key = Globals.CreateGUID()
        oTemplate.Name = "Default"

        ' The font is passed as family name, size and style rather than as a Font object.
        oTemplate.SetAxisFont(oFont.FontFamily.Name, oFont.Size, oFont.Style)
        oTemplate.SetLegendFont(oFont.FontFamily.Name, oFont.Size, oFont.Style)

        oTemplate.AddLineStyle(Color.Orange, eChartLinePattern.Solid, 1) ' 'TXP
        oTemplate.AddLineStyle(Color.Blue, eChartLinePattern.Solid, 1)   ' 'temp
        oTemplate.AddLineStyle(Color.Green, eChartLinePattern.Solid, 1)  ' 'LRI has issue with yellow/green
        oTemplate.AddLineStyle(Color.Fuchsia, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.Red, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.Brown, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.DarkGray, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.Aquamarine, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.DarkViolet, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.LightSteelBlue, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.DarkGoldenrod, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.MediumAquamarine, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.LightPink, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.Lime, eChartLinePattern.Solid, 1)

        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Solid, 1)
        ' The "Default" template ends with a black line after fourteen coloured ones, all solid.
        ChartColorTemplates.Add(oTemplate)

        'alternative
        oTemplate = New ChartTemplate
        oTemplate.BackgroundColor = Color.White
        oTemplate.Key = Globals.CreateGUID()
        oTemplate.Name = "Alternative"

        oTemplate.SetAxisFont(oFont.FontFamily.Name, oFont.Size, oFont.Style)
        oTemplate.SetLegendFont(oFont.FontFamily.Name, oFont.Size, oFont.Style)

        ' The "Alternative" template draws the first line solid and the other fourteen dashed, all
        ' black on white.
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Solid, 1)
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        oTemplate.AddLineStyle(Color.Black, eChartLinePattern.Dash, 1)  ' "Values"
        ChartColorTemplates.Add(oTemplate)

    End Sub

#End Region

    Public Sub CleanRecentProjects()
        ' Walking backward keeps the unvisited indexes valid when RemoveAt shifts later items
        ' down.
        For i = RecentProjects.Count - 1 To 0 Step -1
            If Not File.Exists(RecentProjects(i)) Then RecentProjects.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Saves the Options.
    ''' </summary>
    Public Sub Save()
        ' Stamped before writing so the file carries the current version and the next LoadOptions
        ' skips the upgrade steps.
        Version = CurrentVersion
        Try
            ' This overwrites the file as UTF-16. A write failure is logged, and the change
            ' events are still raised.
            Using sw As New StreamWriter(msFile, False, Encoding.Unicode)
                Dim x As New XmlSerializer(GetType(Options))
                x.Serialize(sw, Me)
            End Using
        Catch ex As Exception
            Instrumentation.AddException(ex, GetType(Options))
        End Try

        ' ToArray takes a snapshot, so a handler that changes an option does not break this loop;
        ' the Clear that follows also drops any entries such handlers add.
        For Each l In moChangedOptions.ToArray
            RaiseEvent OptionChanged(l)
        Next
        moChangedOptions.Clear()
    End Sub

End Class
