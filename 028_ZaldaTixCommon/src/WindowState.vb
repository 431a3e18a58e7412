''' <summary>
''' Holds a three-value window-state enum and a shared ToString that maps each value to its name.
''' The private constructor blocks instances. A value outside the enum falls through the Select and
''' returns Nothing.
''' </summary>
Public NotInheritable Class WindowState

    Private Sub New()
    End Sub

#Region "eWindowState"
    Public Enum eWindowState As Integer

        Normal
        Minimized
        Maximized

    End Enum
#End Region

#Region "ToString"

    Public Shared Function ToString(ByVal aiType As eWindowState) As String

        Select Case aiType
            Case eWindowState.Maximized
                Return "Maximized"
            Case eWindowState.Minimized
                Return "Minimized"
            Case eWindowState.Normal
                Return "Normal"
        End Select


    End Function
#End Region

End Class
