' Application object for the WinForms client, covering startup settings, resolution of assemblies
' embedded as resources, and reporting of unhandled exceptions. Startup hooks the resolver before
' any other work, so later loads of an embedded dependency go through it. A cache keyed by
' resource name returns the same loaded Assembly on repeat requests, and Shutdown clears it.
' Unhandled-exception reporting runs at most once, guarded by a flag.
Imports System.Reflection
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports LORDATIX

Namespace My
  Partial Friend Class MyApplication

    ''' <summary>
    ''' Caches each embedded assembly by resource name, because loading the same bytes again would
    ''' give a separate, incompatible Assembly instance.
    ''' </summary>
    Private Shared s_Assemblies As New Dictionary(Of String, System.Reflection.Assembly)()
    ''' <summary>
    ''' Set after the first report, so later unhandled exceptions during the same exit show no
    ''' further messages.
    ''' </summary>
    Private shuttingDown As Boolean

    Public Sub New()
      MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
      ' Several instances may run at once, settings are not saved automatically, and the
      ' application ends when the main form closes.
      Me.IsSingleInstance = False
      Me.EnableVisualStyles = True
      Me.SaveMySettingsOnExit = False
      Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
      s_Assemblies.Clear()
    End Sub

    Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
      ' The resolver is registered before any code that might need an embedded dependency.
      AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler
      ToolTipController.DefaultController.Rounded = True
      ToolTipController.DefaultController.ToolTipLocation = CType(10, ToolTipLocation)
      ToolTipController.DefaultController.ShowBeak = True
      AppearanceObject.DefaultFont = System.Drawing.SystemFonts.MessageBoxFont
      RepositoryItem.EditValueChangedFiringDelay = 200
    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
      If shuttingDown = False Then
        ' The splash screen is hidden so it does not cover the error message.
        If My.Application.SplashScreen IsNot Nothing Then
          My.Application.SplashScreen.Hide()
        End If

        If ZaldaTix.Common.Application.Project Is Nothing Then
          MessageBox.Show(My.Resources.Strings.UnhandledException, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)

          ' Errors go to the shared event log when it exists, and to the local fallback file
          ' otherwise.
          If ZaldaTix.Common.Application.EventLog IsNot Nothing Then
            ZaldaTix.Common.Application.EventLog.AddError(e.Exception)
          Else
            SaveEvent(e.Exception)
          End If
        Else
          ' A dirty project gets a different message, so the user is told there are unsaved
          ' changes.
          If ZaldaTix.Common.Application.Project.IsDirty Then
            MessageBox.Show(My.Resources.Strings.UnhandledExceptionDirtyProject,
                            My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
          Else
            MessageBox.Show(My.Resources.Strings.UnhandledException, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
          End If
          If ZaldaTix.Common.Application.EventLog IsNot Nothing Then
            ZaldaTix.Common.Application.EventLog.AddError(e.Exception)
          Else
            SaveEvent(e.Exception)
          End If
        End If

        ZaldaTix.WinForms.Utils.SaveLogs(Nothing)

        shuttingDown = True
      End If
    End Sub

    ''' <summary>
    ''' Fallback when the shared event log does not exist yet. It writes to ZaldaTix\EventLog.csv
    ''' under the user's local application data folder.
    ''' </summary>
    Private Sub SaveEvent(ByVal ex As Exception)
      Dim localApp As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ZaldaTix\EventLog.csv")
      Dim eventLog As EventLogger = New EventLogger(localApp)
      eventLog.AddError(ex)
    End Sub

    Private Shared Function MyResolveEventHandler(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
      Dim result As Assembly

      Dim index As Integer = e.Name.IndexOf(",", StringComparison.Ordinal)
      Dim shortName As String
      If index = -1 Then
        shortName = e.Name
      Else
        shortName = e.Name.Substring(0, index)
      End If

      Dim res = "ZaldaTix.Resources." & shortName & ".dll"

      'this may be called more than once 
      If s_Assemblies.ContainsKey(res) Then
        result = s_Assemblies(res)
      Else
        Dim executingAsm = Assembly.GetExecutingAssembly()
        Dim reader = executingAsm.GetManifestResourceStream(res)

        ' When no such resource exists, result stays Nothing and is returned, so the runtime
        ' carries on with its normal failure for that load.
        If reader IsNot Nothing Then
          ' read the thing into a byte array 
          Dim asmData As Byte() = New Byte(CInt(reader.Length - 1)) {}
          reader.Read(asmData, 0, CInt(reader.Length))
          reader.Dispose()
          reader = Nothing

          ' and load the assembly 
          s_Assemblies.Add(res, Assembly.Load(asmData))
          result = s_Assemblies(res)
        End If
      End If

      Return result
    End Function

    Protected Overrides Sub OnCreateMainForm()
      ' Sets the main form whose closing ends the application, as configured in the constructor.
      Me.MainForm = My.Forms.MainForm
    End Sub
  End Class
End Namespace
