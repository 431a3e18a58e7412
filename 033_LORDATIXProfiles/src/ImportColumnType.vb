''' <summary>
''' Converts an eImportColumnType into display text through one shared method, with no instance
''' state. Each known member maps to its own Resources.Strings entry.
''' </summary>
Public NotInheritable Class ImportColumnType

#Region "Methods"
    Public Shared Function ToString(ByVal aiType As eImportColumnType) As String
        Select Case aiType
            Case eImportColumnType.Center
                Return Resources.Strings.ImportColumnTypeCenter
            Case eImportColumnType.EventMarker
                Return Resources.Strings.ImportColumnTypeEvent
            Case eImportColumnType.Latitude
                Return Resources.Strings.ImportColumnTypeLatitude
            Case eImportColumnType.Left
                Return Resources.Strings.ImportColumnTypeLeft
            Case eImportColumnType.Longitude
                Return Resources.Strings.ImportColumnTypeLongitude
            Case eImportColumnType.NotAProfile
                Return Resources.Strings.ImportColumnTypeNotProfile
            Case eImportColumnType.Right
                Return Resources.Strings.ImportColumnTypeRight
            Case eImportColumnType.UnknownLocation
                Return Resources.Strings.ImportColumnTypeUnknown
            ' Unlisted values get the same text as NotAProfile, not the empty string that the
            ' other type classes return.
            Case Else : Return Resources.Strings.ImportColumnTypeNotProfile
        End Select
    End Function
#End Region

End Class
