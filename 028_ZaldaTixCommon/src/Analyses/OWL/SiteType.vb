Imports LORDATIX

Namespace Analyses.OWL
Public NotInheritable Class SiteType
    Inherits Properties.TGInt32

#Region "Public Constants"
    ''' <summary>
    ''' Values are cast straight from the stored integer, so renumbering changes how existing values
    ''' read. None (0) displays as an empty string.
    ''' </summary>
    Public Enum eSiteType
        None = 0
        Type1
        Type2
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

    Public Overloads Function GetValue() As eSiteType
        Return CType(miValue, eSiteType)
    End Function

    Public Overloads Sub SetValue(ByVal Value As eSiteType)
        miValue = Value
        ' SetValue raises the value-changed notification. ViewType.SetValue does not.
        MyBase.OnValueChanged()
    End Sub
#End Region 'Properties

#Region "Methods"
    'Return the value as a string
    Public Overloads Function ToString() As String
        Return ToString(Me.GetValue)
    End Function
    'A static version of the above method so users never have to make an instance of this class just call this.
    Public Overloads Shared Function ToString(ByVal Value As eSiteType) As String
        With Value
            ' A value outside the enum returns Nothing.
            Select Case Value
                Case eSiteType.None
                    Return String.Empty
                Case eSiteType.Type1
                    ' These labels are literals, not resource strings, unlike the ViewType labels.
                    Return "Type 1"
                Case eSiteType.Type2
                    Return "Type 2"
            End Select
        End With
    End Function
#End Region 'Methods
End Class
End Namespace
