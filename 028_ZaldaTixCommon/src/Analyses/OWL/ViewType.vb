Imports LORDATIX

Namespace Analyses.OWL
Public NotInheritable Class ViewType
    Inherits Properties.TGInt32

#Region "Public Constants"
    ''' <summary>
    ''' GetValue casts the stored integer directly, so these explicit numbers fix how existing
    ''' values map to views.
    ''' </summary>
    Public Enum eViewType
        Undefined = 0
        Inputs = 1
        Results = 2
        Grinding = 3
    End Enum
#End Region 'Public Constants

#Region "Constructors"
    Public Sub New(ByVal aiID As Integer)
        MyBase.New()
        MyBase.ID = aiID
        MyBase.DataType = Properties.eDataType.Enum
        moReady.Push(True)
    End Sub
#End Region 'Constructors

#Region "Properties"
    Public Overloads Function GetValue() As eViewType
        Return CType(miValue, eViewType)
    End Function

    Public Overloads Sub SetValue(ByVal Value As eViewType)
        ' Unlike SiteType, this does not raise a value-changed notification.
        miValue = Value
    End Sub
#End Region 'Properties

#Region "Methods"
    'Return the value as a string
    Public Overloads Function ToString() As String
        Return ToString(Me.GetValue)
    End Function
    'A static version of the above method so users never have to make an instance of this class just call this.
    Public Overloads Shared Function ToString(ByVal Value As eViewType) As String
        With Value
            ' Undefined, or any value outside the enum, returns Nothing.
            Select Case Value
                Case eViewType.Inputs
                    Return My.Resources.Strings.Inputs
                Case eViewType.Results
                    ' The Results view is labelled with the WIM locations text, not a "Results"
                    ' string.
                    Return My.Resources.Strings.WIMLocations
                Case eViewType.Grinding
                    Return My.Resources.Strings.Grinding
            End Select
        End With
    End Function
#End Region 'Methods
End Class
End Namespace
