' Base for report generators: each subclass builds a report of a requested type into a folder and
' lists its supported types.
Option Strict On
Option Explicit On
Option Infer Off

Imports ZaldaTix.Common

Public MustInherit Class ReportGenerator
  Public MustOverride Function CreateReport( ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String ) As ReportResults
  Protected Sub New()
  End Sub
  Public ReadOnly Property AllowedReports() As Generic.ICollection(Of eReportType)
    Get
      Return moAllowedReports
    End Get
  End Property
  ''' <summary>
  ''' Subclasses fill this through AllowedReports, which exposes it as mutable.
  ''' </summary>
  Private moAllowedReports As New ObjectModel.Collection(Of eReportType)

End Class
