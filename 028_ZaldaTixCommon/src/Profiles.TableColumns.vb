' Holds two enums, numbered from zero, that name the columns of event and section tables. The
' private constructor keeps the class from being instantiated.
Option Infer On

Public NotInheritable Class TableColumns
#Region "Event"
    Private Sub New()
    End Sub
    Public Enum eEventColumn As Integer
        Key
        Location
        Latitude
        Longitude
        Name
    End Enum
#End Region

#Region "Section"
    Public Enum eSectionsColumn As Integer
        Key
        StartLocation
        StopLocation
        Length
        StartLatitude
        StartLongitude
        StopLatitude
        StopLongitude
        Type
        SectionName
    End Enum
#End Region
End Class
