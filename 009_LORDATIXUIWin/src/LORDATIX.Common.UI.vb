' Maps chart line dash patterns to integer codes, Solid zero through None five.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Enum Constants "

Public Enum eChartLinePattern As Integer
    [Dash] = 1
    [DashDot] = 3
    [DashDotDot4] = 4
    [Dot] = 2
    [None] = 5
    [Solid] = 0
End Enum

#End Region
