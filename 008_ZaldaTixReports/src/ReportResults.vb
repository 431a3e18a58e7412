' Holds a report run's outcome status and its output file names, with Result defaulting to None.
Option Strict On
Option Explicit On
Option Infer Off

Public Enum eReportStatus
  None
  Success
  Failed
  ExcelRowLimitExceeded
  PDFLocked
End Enum

Public Class ReportResults
  Public Property Result As eReportStatus
  Public ReadOnly Property Files As Generic.IList(Of String)
    Get
      ' The list is created on first read, so Files never returns Nothing.
      If moFiles Is Nothing Then
        moFiles = New ObjectModel.Collection(Of String)
      End If
      Return moFiles
    End Get
  End Property
  Private moFiles As ObjectModel.Collection(Of String)
End Class
