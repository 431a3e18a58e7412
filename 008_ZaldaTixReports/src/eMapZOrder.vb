' Map drawing-order levels; Undefined and Route share zero.
Option Strict On
Option Explicit On
Option Infer Off

Public Enum eMapZOrder
  Undefined = 0
  Route = 0
  TotalSection = 1
  GenericSection = 2
  LeaveOutSection = 3
  EventMarker = 4
End Enum
