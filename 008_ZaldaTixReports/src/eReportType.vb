' Report output kinds: summaries as PDF, XLS or TXT, details as XLS or TXT.
Option Strict On
Option Explicit On
Option Infer Off

Public Enum eReportType

  None

  SummaryPDF

  SummaryXLS

  SummaryTXT

  DetailedXLS

  DetailedTXT

End Enum
