' Loads every unit and unit category once from an XML resource embedded in the assembly, then
' routes conversions to the category object of the units involved. All state is shared: the first
' access to any property or conversion method runs CheckInstance, whose single instance's
' constructor fills the unit array and the category dictionary. Each conversion first checks that
' both units share a category. Equal units are handled as a copy or no-op; otherwise the work goes
' to the UnitCategory, or subclass, stored for that category.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Xml
Imports System.Reflection

Public NotInheritable Class UnitConversion2

#Region " Members "

  ''' <summary>
  ''' Keys are category IDs. Four categories map to dedicated subclasses; the others map to plain
  ''' UnitCategory instances built from the XML.
  ''' </summary>
  Private Shared moCategories As ReadOnlyDictionary(Of eUnitCategory, UnitCategory)
  ''' <summary>
  ''' Indexed by eUnit value, so the element at position n must describe the unit whose ID is n.
  ''' </summary>
  Private Shared moUnits() As Unit

  Private Shared moUnitConversion As UnitConversion2

#End Region

#Region " Properties "

  Public Shared ReadOnly Property Category(ByVal aiCategory As eUnitCategory) As String
    Get
      Call CheckInstance()
      ' A category missing from the dictionary makes the indexer throw KeyNotFoundException.
      Return moCategories(aiCategory).Name
    End Get
  End Property

  Public Shared ReadOnly Property Categories As ReadOnlyDictionary(Of eUnitCategory, UnitCategory)
    Get
      Call CheckInstance()
      Return UnitConversion2.moCategories
    End Get
  End Property

  Public Shared ReadOnly Property Unit(ByVal aiUnit As eUnit) As Unit
    Get
      Call CheckInstance()
      ' The enum value is used directly as the array index, so an ID beyond the loaded units
      ' throws IndexOutOfRangeException.
      Return UnitConversion2.moUnits(aiUnit)
    End Get
  End Property

  Public Shared ReadOnly Property Units() As Unit()
    Get
      Call CheckInstance()
      Return UnitConversion2.moUnits
    End Get
  End Property

#End Region

#Region " Methods and functions "

  Private Shared Sub CheckInstance()

    If UnitConversion2.moUnitConversion Is Nothing Then
      ' The instance is stored only after its constructor finishes. If loading throws,
      ' moUnitConversion stays Nothing and the next call tries again.
      moUnitConversion = New UnitConversion2()
    End If

  End Sub

  Private Sub New()

    Dim oDoc As New XmlDocument
    Dim oNodes As XmlNodeList
    Dim iCategory As eUnitCategory
    Dim oCat As UnitCategory
    Dim oDict As Dictionary(Of eUnitCategory, UnitCategory)

    ' The resource name must match the embedded file's manifest name exactly, including its
    ' namespace prefix.
    Using str As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("LORDATIX.Units.xml")
      oDoc.Load(str)
    End Using

    Try
      oNodes = oDoc.SelectNodes("Units/Unit")
      ReDim UnitConversion2.moUnits(oNodes.Count - 1)
      For iIndex As Int32 = 0 To oNodes.Count - 1
        ' Units are stored in document order. The XML must therefore list them by ascending ID
        ' from 0 without gaps for Unit(aiUnit) to return the right one.
        UnitConversion2.moUnits(iIndex) = New Unit(oNodes.Item(iIndex))
      Next iIndex

      oNodes = oDoc.SelectNodes("Units/Category")
      oDict = New Dictionary(Of eUnitCategory, UnitCategory)(oNodes.Count)
      ' These four categories are added first with their own subclasses. The XML entries for these
      ' IDs, and any repeated IDs in the XML, are then skipped by the ContainsKey test below.
      oDict.Add(eUnitCategory.Temperature, New Temperature)
      oDict.Add(eUnitCategory.TemperatureDifferential, New TemperatureDifferential)
      oDict.Add(eUnitCategory.PCCMaturityTempTimeFactor, New Maturity)
      oDict.Add(eUnitCategory.Pressure, New Pressure)
      For iIndex As Int32 = 0 To oNodes.Count - 1
        ' The attribute text becomes the enum through implicit conversion, so it must be a numeric
        ' string.
        iCategory = oNodes.Item(iIndex).SelectSingleNode("@iID").Value
        If oDict.ContainsKey(iCategory) = False Then
          oCat = New UnitCategory(iCategory, oNodes.Item(iIndex).SelectSingleNode("@sName").Value)
          oDict.Add(iCategory, oCat)
        End If
      Next iIndex
      UnitConversion2.moCategories = New ReadOnlyDictionary(Of eUnitCategory, UnitCategory)(oDict)

    Finally
      oDoc = Nothing
      oNodes = Nothing
    End Try

  End Sub

  Public Shared Function ConvertScalar(ByVal afOldValue As Single, _
                                       ByRef afNewValue As Single, _
                                       ByVal aiOldUnit As eUnit, _
                                       ByVal aiNewUnit As eUnit) As Boolean

    Call CheckInstance()

    ' Units of different categories are not converted; the method returns False and leaves
    ' afNewValue untouched.
    If Units(aiOldUnit).Category = Units(aiNewUnit).Category Then
      If aiOldUnit = aiNewUnit Then
        afNewValue = afOldValue
        Return True
      Else
        ' The old unit's category picks the converter, which applies a scale factor or falls back
        ' to native code.
        Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertScalar(afOldValue, afNewValue, aiOldUnit, aiNewUnit)
      End If
    Else
      Return False
    End If

  End Function

  Public Shared Function ConvertScalar(ByVal afOldValue As Double, _
                                       ByRef afNewValue As Double, _
                                       ByVal aiOldUnit As eUnit, _
                                       ByVal aiNewUnit As eUnit) As Boolean

    Call CheckInstance()

    If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
      If aiOldUnit = aiNewUnit Then
        afNewValue = afOldValue
        Return True
      Else
        Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertScalar(afOldValue, afNewValue, aiOldUnit, aiNewUnit)
      End If
    Else
      Return False
    End If

  End Function

  Public Overloads Shared Function ConvertArray(ByRef afValues() As Single, _
                                                ByVal aiOldUnit As eUnit, _
                                                ByVal aiNewUnit As eUnit) As Boolean

    Call CheckInstance()

    If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
      If aiOldUnit = aiNewUnit Then
        Return True
      Else
        ' For Single, the category builds a new array and, through the ByRef chain, replaces the
        ' caller's afValues with it.
        Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertArray(afValues, aiOldUnit, aiNewUnit)
      End If
    Else
      Return False
    End If

  End Function

  Public Overloads Shared Function ConvertArray(ByRef afOldValues() As Single, _
                                                ByRef afNewValues() As Single, _
                                                ByVal aiOldUnit As eUnit, _
                                                ByVal aiNewUnit As eUnit) As Boolean

    Call CheckInstance()

    If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
      If aiOldUnit = aiNewUnit Then
        ' Unlike the category method, this copy does not resize, so afNewValues must already hold
        ' at least afOldValues.Length elements.
        Array.Copy(afOldValues, afNewValues, afOldValues.Length)
        Return True
      Else
        ' For different units, the category assigns a newly built array to afNewValues, so the
        ' caller's array may be Nothing here.
        Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertArray(afOldValues, afNewValues, aiOldUnit, aiNewUnit)
      End If
    Else
      Return False
    End If

  End Function

  Public Overloads Shared Function ConvertArray(ByRef afValues() As Double, _
                                                ByVal aiOldUnit As eUnit, _
                                                ByVal aiNewUnit As eUnit) As Boolean

    Call CheckInstance()

    If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
      If aiOldUnit = aiNewUnit Then
        Return True
      Else
        ' The Double category method converts afValues in place and returns False for an empty
        ' array.
        Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertArray(afValues, aiOldUnit, aiNewUnit)
      End If
    Else
      Return False
    End If

  End Function

  Public Overloads Shared Function ConvertArray(ByRef afOldValue() As Double, _
                                                ByRef afNewValue() As Double, _
                                                ByVal aiOldUnit As eUnit, _
                                                ByVal aiNewUnit As eUnit, _
                                                ByVal abUseNewArray As Boolean) As Boolean

    Call CheckInstance()

    ' The copy happens only when abUseNewArray is set and the units are equal; the value 1
    ' converts to True. For different units of one category and arrays of the same length, the
    ' values are converted into afNewValue when abUseNewArray is set, else in afOldValue itself.
    ' Otherwise nothing is written, and the result only tells whether both units share a
    ' category and the arrays have the same length.
    ' Both operands of And are evaluated, so afNewValue must not be Nothing.
    If abUseNewArray And aiOldUnit = aiNewUnit Then
      afOldValue.CopyTo(afNewValue, afNewValue.GetLowerBound(0))
      Return 1
    ElseIf aiOldUnit <> aiNewUnit AndAlso _
           moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category AndAlso _
           afOldValue.Length = afNewValue.Length Then
      If Not abUseNewArray Then Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertArray(afOldValue, aiOldUnit, aiNewUnit)
      ' Copying first and then converting afNewValue in place leaves afOldValue unchanged.
      afOldValue.CopyTo(afNewValue, afNewValue.GetLowerBound(0))
      Return Categories(UnitConversion2.Unit(aiOldUnit).Category).ConvertArray(afNewValue, aiOldUnit, aiNewUnit)
    Else
      Return moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category And _
             afOldValue.Length = afNewValue.Length
    End If

  End Function

#End Region

End Class
