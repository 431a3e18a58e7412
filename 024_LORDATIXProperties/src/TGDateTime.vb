' Holds a DateTime property value with a date format copied from the current culture, which both
' ToString overloads use. The SetValue overloads raise the change notification only when the
' stored value actually changes.
Imports System.Globalization
Public NotInheritable Class TGDateTime
  Inherits IProperty

  Private mdValue As DateTime
  Private moDisplayFormat As DateTimeFormatInfo

  Friend Sub New(ByVal aiID As Integer, ByVal asName As String)

    ID = aiID
    Name = asName
    DataType = eDataType.DTDateTime

    ' A CultureInfo built from the current culture's name is a separate, writable copy, so
    ' DisplayFormat can be changed without altering the thread's culture.
    moDisplayFormat = New CultureInfo(CultureInfo.CurrentCulture.Name).DateTimeFormat

    moReady.Push(True)
  End Sub

  Public ReadOnly Property DisplayFormat() As DateTimeFormatInfo
    Get
      Return moDisplayFormat
    End Get
  End Property

  Public Overloads Function GetValue() As DateTime
    Return mdValue
  End Function

  Public Overloads Sub SetValue(ByVal Value As DateTime)
    If DateTime.Compare(mdValue, Value) <> 0 Then
      mdValue = Value
      OnValueChanged()
    End If
  End Sub

  ''' <summary>
  ''' Set the date and Time using seperate date and time values.
  ''' </summary>
  ''' <param name="adDate">The Date Value </param>
  ''' <param name="adTime">The Time Value</param>
  Public Overloads Sub SetValue(ByVal adDate As DateTime, ByVal adTime As DateTime)
    ' Year, month and day come from adDate, and hour, minute and second from adTime. Milliseconds
    ' are dropped, so a time of 14:30:15.250 gives 14:30:15.000, and the Kind becomes Unspecified.
    Dim ldNewDate As DateTime = New DateTime(adDate.Year, adDate.Month, adDate.Day, adTime.Hour, adTime.Minute, adTime.Second)

    If DateTime.Compare(mdValue, ldNewDate) <> 0 Then
      mdValue = ldNewDate
      OnValueChanged()
    End If
  End Sub

  Public Overloads Function ToString() As String
    Return mdValue.ToString(DisplayFormat)
  End Function

  Public Overloads Function ToString(ByVal asFormat As String) As String
    Return mdValue.ToString(asFormat, DisplayFormat)
  End Function

End Class
