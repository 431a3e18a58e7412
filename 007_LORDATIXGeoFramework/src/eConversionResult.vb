' Failed comes first, so an unset result defaults to Failed.
Option Strict On
Option Infer Off
Option Explicit On

Public Enum eConversionResult
   Failed
   Success
End Enum
