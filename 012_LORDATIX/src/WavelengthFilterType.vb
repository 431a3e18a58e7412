' Wraps an integer property from the TGInt32 base as a wavelength filter choice. The constructor
' tags the data as an inherited Int32. GetValue and SetValue cast between the enum and the
' inherited integer, and SetValue raises the base change notification. Display text comes from the
' shared ToString overload, which reads localized strings from My.Resources, while ToShortString
' returns fixed abbreviations.
Imports System.Reflection
Imports System.Resources

Public NotInheritable Class WavelengthFilterType
    Inherits Properties.TGInt32

#Region "Enumerations and Classes"
    ''' <summary>
    ''' Members take implicit values 0 through 10 in order, and those integers are what miValue
    ''' holds, so reordering members changes the meaning of stored values.
    ''' </summary>
    Public Enum eWavelengthFilterType
        None
        Butterworth4Bandpass
        Butterworth3Lowpass
        Butterworth3Highpass
        IRI
        MovingAverageLowpass
        MovingAverageBandpass
        MovingAverageHighpass
        Detrend
        AntiSmoothing
        PTRN
    End Enum
#End Region

#Region "Attributes"
    ''' <summary>
    ''' Created on the first use of GetString and then shared by every instance.
    ''' </summary>
    Private Shared moResourceManager As ResourceManager
#End Region

#Region "Constructors and Initialization"

    Friend Sub New(ByVal aiID As Integer, ByVal asName As String)
      ID = aiID
      Name = asName
      DataType = Properties.eDataType.DTInheritedInt32
      moReady.Push(True)
    End Sub
#End Region

#Region "New Methods"
    ''' <summary>
    ''' Casts without a range check, so a stored integer outside 0 to 10 comes back as an unnamed
    ''' enum value.
    ''' </summary>
    Public Function GetValue() As WavelengthFilterType.eWavelengthFilterType
      Return CType(miValue, WavelengthFilterType.eWavelengthFilterType)
    End Function
    Public Sub SetValue(ByVal Value As WavelengthFilterType.eWavelengthFilterType)
      ' Stores the value before calling OnValueChanged, so the notification follows the update.
      miValue = CInt(Value)
      Me.OnValueChanged()
    End Sub

    '' Tells us to properly convert this enum to a string
    Private Shared ReadOnly Property GetString(ByVal asName As String) As String
      Get
        If moResourceManager Is Nothing Then
          moResourceManager = New ResourceManager("LORDATIX.Common.Strings", System.Reflection.Assembly.GetExecutingAssembly)
        End If

        Return moResourceManager.GetString(asName)
      End Get
    End Property

    '' Converts to easy-to-use string values
    Public Overloads Function ToString() As String
      ' Passes the current value to the shared overload; because it is declared Overloads rather
      ' than Overrides, a call through an Object or base-class reference does not reach it.
      Return ToString(Me.GetValue)
    End Function
    Public Function ToShortString() As String
      ' For example, a stored 3 gives "BWHP". Detrend and AntiSmoothing have no short form, so a
      ' stored 8 or 9 falls to Case Else and returns an empty string, as None and out-of-range
      ' values do.
      Select Case Me.GetValue
        Case eWavelengthFilterType.Butterworth4Bandpass
          Return "BWBP"
        Case eWavelengthFilterType.Butterworth3Highpass
          Return "BWHP"
        Case eWavelengthFilterType.Butterworth3Lowpass
          Return "BWLP"
        Case eWavelengthFilterType.IRI
          Return "IRI"
        Case eWavelengthFilterType.MovingAverageBandpass
          Return "MABP"
        Case eWavelengthFilterType.MovingAverageHighpass
          Return "MAHP"
        Case eWavelengthFilterType.MovingAverageLowpass
          Return "MALP"
        Case eWavelengthFilterType.None
          Return ""
        Case eWavelengthFilterType.PTRN
          Return "PTRN"
        Case Else
          Return ""
      End Select
    End Function
    ''' <summary>
    ''' Each of the eleven members has a case; with no Case Else, any other integer cast to the enum
    ''' leaves the return value at its default, Nothing.
    ''' </summary>
    Public Overloads Shared Function ToString(ByVal aiFilterType As WavelengthFilterType.eWavelengthFilterType) As String
      Select Case aiFilterType
        Case eWavelengthFilterType.AntiSmoothing
          Return My.Resources.Strings.FilterAS
        Case eWavelengthFilterType.Butterworth4Bandpass
          Return My.Resources.Strings.FilterBWBP
        Case eWavelengthFilterType.Butterworth3Highpass
          Return My.Resources.Strings.FilterBWHP
        Case eWavelengthFilterType.Butterworth3Lowpass
          Return My.Resources.Strings.FilterBWLP
        Case eWavelengthFilterType.Detrend
          Return My.Resources.Strings.FilterDetrend
        Case eWavelengthFilterType.IRI
          Return My.Resources.Strings.FilterIRI
        Case eWavelengthFilterType.MovingAverageBandpass
          Return My.Resources.Strings.FilterMABP
        Case eWavelengthFilterType.MovingAverageHighpass
          Return My.Resources.Strings.FilterMAHP
        Case eWavelengthFilterType.MovingAverageLowpass
          Return My.Resources.Strings.FilterMALP
        Case eWavelengthFilterType.None
          Return My.Resources.Strings.FilterNone
        Case eWavelengthFilterType.PTRN
          Return My.Resources.Strings.FilterPTRN
      End Select
    End Function
#End Region

End Class
