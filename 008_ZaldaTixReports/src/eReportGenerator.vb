' Identifies which generator produces a report; None is zero.
Option Strict On
Option Explicit On
Option Infer Off
Public Enum eReportGenerator
  None
  Viewer
  AFM
  APS
  OWL
  PB
  PC
  PSD
  RQ
  RSE
  SAM
  Profilograph
End Enum
