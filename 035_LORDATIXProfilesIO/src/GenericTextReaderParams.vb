' Holds the settings for reading profile data from text: sample interval and its unit, elevation
' unit, decimal symbol, the line where data starts, and an ordered list of column roles.
' ContainsProfiles checks those roles to tell whether any column holds profile values.
Option Explicit On
Option Strict On

Public NotInheritable Class GenericTextReaderParams
#Region "Declarations"

    Public Enum eDecimalSymbol
        Undefined
        Period
        Comma
    End Enum

#End Region

#Region "Members"

    Public Property SampleInterval As Single
    Public Property SampleIntervalUnit As LORDATIX.Units.eUnit
    Public Property ElevationUnit As LORDATIX.Units.eUnit
    Public Property DecimalSymbol As eDecimalSymbol = Profiles.IO.GenericTextReaderParams.eDecimalSymbol.Period
    Public Property DataStartLine As Integer
    ''' <summary>
    ''' Column roles kept in list order; ColumnLocations returns this same list, so callers fill it
    ''' in place.
    ''' </summary>
    Private ReadOnly moColumnLocations As New List(Of eImportColumnType)

#End Region

#Region "Properties"

    Public ReadOnly Property ColumnLocations() As IList(Of eImportColumnType)
        Get
            Return moColumnLocations
        End Get
    End Property

    ''' <summary>
    ''' Maps DecimalSymbol to its character; Undefined gives an empty string.
    ''' </summary>
    Public ReadOnly Property DecimalSymbolToString() As String
        Get
            Select Case DecimalSymbol
                Case eDecimalSymbol.Period
                    Return "."
                Case eDecimalSymbol.Comma
                    Return ","
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property ContainsProfiles() As Boolean
        Get
            For Each ColTyp As eImportColumnType In ColumnLocations
                ' Left, Right, Center or UnknownLocation each count as a profile column; an empty
                ' list yields False.
                If ColTyp = eImportColumnType.Left _
                  OrElse ColTyp = eImportColumnType.Right _
                  OrElse ColTyp = eImportColumnType.Center _
                  OrElse ColTyp = eImportColumnType.UnknownLocation Then

                    Return True
                End If
            Next
            Return False
        End Get
    End Property

#End Region
End Class
