Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Markup
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraWizard
Imports ZaldaTix.Common

Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO.ReaderWriter
Imports LORDATIX.Common.Enumerations

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class frmMain
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Friend WithEvents lets handlers bind through Handles clauses; assigning a new instance to one
  ''' of these fields detaches those handlers from the old object and attaches them to the new one.
  ''' </summary>
  Friend WithEvents RibbonControl As RibbonControl2
  Friend WithEvents btnViewer As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgView As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents btnEditor As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAnalysis As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpMain As DevExpress.XtraBars.Ribbon.RibbonPage
  Friend WithEvents tbbSave As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbCloseProject As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuEmail As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbOptions As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuRecentProjects As DevExpress.XtraBars.BarSubItem
  Friend WithEvents btnSaveLogs As DevExpress.XtraBars.BarButtonItem
  ''' <summary>
  ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls directly
  ''' but holds up the window for as long as it runs.
  ''' </summary>
  Friend WithEvents tmrAutoRecovery As System.Windows.Forms.Timer
  Friend WithEvents btnLeft As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnCenter As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAll As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnClear As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgSelection As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents btnUsersGuide As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnRoadProfile As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAbout As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents rpgDisplay As DevExpress.XtraBars.Ribbon.RibbonPageGroup
  Friend WithEvents lblStatusBarMessage As DevExpress.XtraBars.BarStaticItem
  Friend WithEvents btnAddFile As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents btnAnalysisList As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuAnalysisList As DevExpress.XtraBars.PopupMenu
  Friend WithEvents tbbShowEvents As DevExpress.XtraBars.BarEditItem
  Friend WithEvents chkShowEvents As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents tbbReport As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbbReportScreenshot As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuReportExportExcel As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuReportExportText As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbgProfileSelection As DevExpress.XtraBars.BarButtonGroup
  Friend WithEvents btnRight As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents tbgProfileSelectionTools As DevExpress.XtraBars.BarButtonGroup
  Friend WithEvents tbbMileposts As DevExpress.XtraBars.BarEditItem
  Friend WithEvents chkMileposts As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
  Friend WithEvents tbbUnits As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnits As DevExpress.XtraBars.PopupMenu
  Friend WithEvents mnuUnitsLongLong As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsLongShort As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsShortLong As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents mnuUnitsShortShort As DevExpress.XtraBars.BarButtonItem
  Friend WithEvents BarAndDockingController1 As DevExpress.XtraBars.BarAndDockingController

  ''' <summary>
  ''' Literal copy of the class name; renaming the class does not update it.
  ''' </summary>
  Private Const csName As String = "frmMain"

  Private _hasUnhandledException As Boolean
  ''' <summary>
  ''' Boolean fields start False, so this reads as not ready until code sets it.
  ''' </summary>
  Private mbReady As Boolean
  Private mbResizing As Boolean
  Private _autoRecoverySaveTask As System.Threading.Tasks.Task
  ''' <summary>
  ''' ReadOnly fields can be set only in a declaration or a constructor, so these three keep the
  ''' same instance for the whole life of the form.
  ''' </summary>
  Private ReadOnly _dataFileProcessor As DataFileProcessor
  Private ReadOnly _viewFactory As WinForms.ViewFactory
  Private ReadOnly _fileExportFactory As WinForms.FileExportFactory
  Private _CurrentWorkspace As Common.Workspace

  ''' <summary>
  ''' WPF allows only one Application object per AppDomain, and constructing a second one throws, so
  ''' this single reference has to be reused rather than replaced.
  ''' </summary>
  Private _WPFApplication As System.Windows.Application
  Private _IsCloseReasonException As Boolean

End Class
