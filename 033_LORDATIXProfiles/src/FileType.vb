' Maps the supported profile file formats to display names, extension lists and file dialog filter
' strings, and maps a file extension back to a format. Filter builds on Name, pairing its text
' with semicolon-joined wildcard patterns. ExtensionToType tries exact extensions first, then
' treats A or P followed by a digit as KJLaw, and otherwise returns None. The class holds no
' state.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

<System.Reflection.Obfuscation(ApplyToMembers:=False, Feature:="renaming", Exclude:=True)>
Public NotInheritable Class FileType
  <System.Reflection.Obfuscation(ApplyToMembers:=True, Feature:="renaming", Exclude:=True)>
  Public Enum eFileType
    None
    Ames
    Dynatest
    ERD
    KJLaw
    PavementProfile
    Texas
    Dipstick
  End Enum

  ''' <summary>
  ''' Private, so the class can only be used through its shared members.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Builds display text, a bar, then the patterns. For example, Ames gives "Ames (*.ard, *.adf,
  ''' *.ldf)|*.ard;*.adf;*.ldf", and an unlisted value gives an empty string.
  ''' </summary>
  Public Overloads Shared Function Filter(Value As eFileType) As String
    Select Case Value
      Case eFileType.Ames : Return Name(Value) & " (*.ard, *.adf, *.ldf)|*.ard;*.adf;*.ldf"
      Case eFileType.Dynatest : Return Name(Value) & " (*.rsp)|*.rsp"
      Case eFileType.ERD : Return Name(Value) & " (*.erd)|*.erd"
      Case eFileType.KJLaw : Return Name(Value) & " (*.a*, *.p*)|*.a*;*.p*"
      Case eFileType.PavementProfile : Return Name(Value) & " (*.ppf)|*.ppf"
      Case eFileType.Texas : Return Name(Value) & " (*.pro)|*.pro;"
      Case eFileType.Dipstick : Return Name(Value) & " (*.elv)|*.elv;"
      Case eFileType.None : Return Name(Value) & " (*.*)|*.*;"
      Case Else : Return ""
    End Select
  End Function

  ''' <summary>
  ''' Returns a bracketed list of extensions for display. KJLaw shows wildcard prefixes because its
  ''' extensions vary.
  ''' </summary>
  Public Overloads Shared Function Extensions(Value As eFileType) As String
    Select Case Value
      Case eFileType.None : Return "(*)"
      Case eFileType.Ames : Return "(ard, adf, ldf)"
      Case eFileType.Dynatest : Return "(rsp)"
      Case eFileType.ERD : Return "(erd)"
      Case eFileType.KJLaw : Return "(a*,p*)"
      Case eFileType.PavementProfile : Return "(ppf)"
      Case eFileType.Texas : Return "(pro)"
      Case eFileType.Dipstick : Return "(elv)"
      Case Else : Return ""
    End Select
  End Function

  Public Overloads Shared Function Name(Value As eFileType) As String
    Select Case Value
      Case eFileType.None : Return "All"
      Case eFileType.Ames : Return "Ames"
      Case eFileType.Dynatest : Return "Dynatest"
      Case eFileType.ERD : Return "ERD"
      Case eFileType.KJLaw : Return "KJLaw"
      Case eFileType.PavementProfile : Return "Pavement Profile"
      Case eFileType.Texas : Return "Texas"
      Case eFileType.Dipstick : Return "Dipstick"
      Case Else : Return ""
    End Select
  End Function

  ''' <summary>
  ''' Expects the leading dot, because the first character is dropped, and an empty string makes
  ''' Substring throw. For example, ".a12" becomes "A12", matches no exact case, fits the A-digit
  ''' pattern and returns KJLaw.
  ''' </summary>
  Public Shared Function ExtensionToType(ByVal asExtension As String) As eFileType
    Dim lsExtension As String = asExtension.Substring(1).ToUpperInvariant

    Select Case lsExtension
      Case "ARD", "ADF", "LDF" : Return eFileType.Ames
      Case "RSP" : Return eFileType.Dynatest
      Case "ELV" : Return eFileType.Dipstick
      Case "ERD" : Return eFileType.ERD
      Case "PPF" : Return eFileType.PavementProfile
      Case "PRO" : Return eFileType.Texas
    End Select

    ' Inspect common extensions.
    If Regex.IsMatch(lsExtension, "^A\d") OrElse Regex.IsMatch(lsExtension, "^A\d\d") OrElse
       Regex.IsMatch(lsExtension, "^P\d") OrElse Regex.IsMatch(lsExtension, "^P\d\d") Then Return eFileType.KJLaw

    ' Default to None.
    Return eFileType.None
  End Function
End Class
