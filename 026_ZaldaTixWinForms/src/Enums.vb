' Declares the map keys Start and Stop, with Undefined as zero.
Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports ZaldaTix.Common


Namespace ZaldaTix.WinForms
Friend Enum eMapKeys
    Undefined = 0
    Start
    [Stop]
End Enum

End Namespace
