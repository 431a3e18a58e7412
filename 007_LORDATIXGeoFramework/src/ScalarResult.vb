' One converted X/Y point; a default instance reports Result Failed.
Option Explicit On
Option Strict On
Option Infer Off

Public Structure ScalarResult

   Public X As Double
   Public Y As Double
   Public Result As eConversionResult
   Public Exception As Exception

End Structure
