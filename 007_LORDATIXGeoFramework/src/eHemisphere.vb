' Undefined is the zero default; GeoUtils helpers return only North or South.
Option Strict On
Option Infer Off
Option Explicit On

Public Enum eHemisphere
   Undefined

   North
   South
End Enum
