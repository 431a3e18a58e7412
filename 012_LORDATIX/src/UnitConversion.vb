Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>The 'UnitConversion' class applies the unit conversion algorithm
''' of the native conversion library. It provides functionality around units for the developers
''' of science software.
''' </summary>
''' <remarks>
''' <para>The <b>xml</b>-file 'Units.xml' is embedded in this project. It defines the
''' physical units (e.g. m for meter or s for seconds) and the unit categories.
''' </para>
''' <para>A conversion is only possible between units of the same category.
''' The conversion itself is done by the native library.
''' </para></remarks>
Public NotInheritable Class UnitConversion
#Region "Members"
    ''' <summary>Read-only collection of the unit categories</summary>
    ''' <remarks>The collection is filled from the embedded 'Units.xml'.
    ''' </remarks>
    Private Shared moCategories As ObjectModel.ReadOnlyCollection(Of UnitCategory)
    ''' <summary>Lookup table for units</summary>
    ''' <remarks>This array allows a lookup of the Unit based upon the unit ID in
    ''' the function 'ConvertUnit'.
    ''' </remarks>
    Private Shared moUnits() As Unit
    ''' <summary>
    ''' Holds the single private instance. It only marks that the shared tables have been loaded; no
    ''' member reads it for anything else.
    ''' </summary>
    Private Shared moUnitConversion As UnitConversion
#End Region

#Region "dll calls"
    ''' <summary>
    ''' Single-value entry point in single precision. The structure is passed by reference In/Out so
    ''' the native side can write fNewValue back. Its field order and types must stay as declared,
    ''' because Structure members are laid out sequentially. A return of 1 is taken as success.
    ''' </summary>
    <DllImport("BRAVAREN_unitcv.dll", EntryPoint:="uncv_dll", ExactSpelling:=True,
      CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Shared Function uncv_dll(
            <[In](), Out()> ByRef tUnitConv As ConversionParameters) As Integer
    End Function

    ''' <summary>
    ''' Double-precision twin of uncv_dll with the same contract, using ConversionParametersD.
    ''' </summary>
    <DllImport("BRAVAREN_unitcv.dll", EntryPoint:="uncv_dll_dp", ExactSpelling:=True,
      CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Shared Function uncv_dll_dp(
            <[In](), Out()> ByRef tUnitConv As ConversionParametersD) As Integer
    End Function

    ''' <summary>
    ''' Array entry point in single precision. iFillNewArr 1 writes results into xNewValArr; 0
    ''' writes them back into xOldValArr, which is why that array is marshalled In/Out. iArrSize
    ''' must not exceed the length of either array.
    ''' </summary>
    <DllImport("BRAVAREN_unitcv.dll", EntryPoint:="uncvarr_dll", ExactSpelling:=True,
      CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Shared Function uncvarr_dll(
            <[In]()> ByVal iFillNewArr As Integer,
            <[In]()> ByVal iOldUnit As eUnit,
            <[In]()> ByVal iNewUnit As eUnit,
            <[In]()> ByVal iArrSize As Integer,
            <[In](), Out()> ByVal xOldValArr() As Single,
            <Out()> ByVal xNewValArr() As Single) As Integer
    End Function

    ''' <summary>
    ''' Double-precision twin of uncvarr_dll with the same flag and size rules.
    ''' </summary>
    <DllImport("BRAVAREN_unitcv.dll", EntryPoint:="uncvarr_dll_dp", ExactSpelling:=True,
      CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Shared Function uncvarr_dll_dp(
            <[In]()> ByVal iFillNewArr As Integer,
            <[In]()> ByVal iOldUnit As eUnit,
            <[In]()> ByVal iNewUnit As eUnit,
            <[In]()> ByVal iArrSize As Integer,
            <[In](), Out()> ByVal xOldValArr() As Double,
            <Out()> ByVal xNewValArr() As Double) As Integer
    End Function
#End Region '"dll calls"

#Region "Properties / GUI related"

    ''' <summary>
    ''' Get the name of a UnitCategory based upon its ID
    ''' </summary>
    ''' <param name="aiCategory">The category identifier.</param>
    ''' <value>The name of the item in the collection of category objects at
    ''' the given enumerator ID.</value>
    ''' <returns>The name of a single collection entry.
    ''' <para>If the index is out of range, then you will get an 'index out of range' exception.</para></returns>
    Public Shared ReadOnly Property Category(ByVal aiCategory As eUnitCategory) As String
        Get
            ' The first access to any member loads Units.xml, so a failure while reading the XML
            ' surfaces here as an exception.
            checkInstance()
            ' The enum value is used as a position in the collection, so the Category entries in
            ' Units.xml must be ordered so that entry i has iID i.
            Return moCategories.Item(aiCategory).Name
        End Get
    End Property

    ''' <summary><para>Obtains a list containing all available unit categories. </para></summary>
    ''' <value>The collection of categories.</value>
    Public Shared ReadOnly Property Categories() As ObjectModel.ReadOnlyCollection(Of UnitCategory)
        Get
            checkInstance()
            Return moCategories
        End Get
    End Property
    ''' <summary>
    ''' Get a Unit object based upon its identifier.
    ''' </summary>
    ''' <param name="aiUnit">The unit identifier.</param>
    ''' <value>The object representing a specific unit assigned to the
    ''' passed identifier.</value>
    ''' <returns>The object representing a specific unit assigned to the
    ''' passed identifier.</returns>
    Public Shared ReadOnly Property Unit(ByVal aiUnit As eUnit) As Unit
        Get
            checkInstance()
            ' moUnits is filled in document order, so the Unit element at position i must be the
            ' one whose ID is i. Otherwise a different unit is returned.
            Return moUnits(aiUnit)
        End Get
    End Property
    ''' <summary>
    ''' Return the array of Unit instances. 
    ''' </summary>
    ''' <value>
    ''' The array of all available units.
    ''' </value>
    Public Shared ReadOnly Property Units() As Unit()
        Get
            checkInstance()
            ' The caller receives the shared array itself, so writing into it changes the lookup
            ' used by every conversion.
            Return moUnits
        End Get
    End Property
#End Region '"Properties / GUI related"

#Region "Public Functions / convert"

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks><para>'WARNING': Not relative, but absolut conversion.</para></remarks>
    Public Shared Function ConvertUnit(ByVal afOldValue As Single,
                                       ByRef afNewValue As Single,
                                       ByVal aiOldUnit As eUnit,
                                       ByVal aoNewUnit As Unit) As Boolean
        ' aoNewUnit is dereferenced without a check, so Nothing throws NullReferenceException.
        ' Unlike the array overloads, it is not mapped to eUnit.None.
        Return ConvertUnit(afOldValue, afNewValue, aiOldUnit, aoNewUnit.ID)
    End Function
    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <returns>Returns true if the operation was successful. </returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Single,
                                       ByRef afNewValue As Single,
                                       ByVal aoOldUnit As Unit,
                                       ByVal aiNewUnit As eUnit) As Boolean
        ' Nothing for aoOldUnit throws NullReferenceException here.
        Return ConvertUnit(afOldValue, afNewValue, aoOldUnit.ID, aiNewUnit)
    End Function

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks><para>'WARNING': Not relative, but absolut conversion.</para></remarks>
    Public Shared Function ConvertUnit(ByVal afOldValue As Single,
                                       ByRef afNewValue As Single,
                                       ByVal aoOldUnit As Unit,
                                       ByVal aoNewUnit As Unit) As Boolean
        ' Both units must be non-Nothing, because .ID is read from each.
        Return ConvertUnit(afOldValue, afNewValue, aoOldUnit.ID, aoNewUnit.ID)
    End Function

    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Single,
                                            ByRef afNewValue() As Single,
                                            ByVal aoOldUnit As Unit,
                                            ByVal aiNewUnit As eUnit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim oldId As eUnit
        ' A missing unit becomes eUnit.None. The core overload then decides through its category
        ' lookup whether the conversion goes ahead.
        If aoOldUnit Is Nothing Then _
                    oldId = eUnit.None Else oldId = aoOldUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, oldId, aiNewUnit, abUseNewArray)
    End Function
    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Single,
                                            ByRef afNewValue() As Single,
                                            ByVal aiOldUnit As eUnit,
                                            ByVal aoNewUnit As Unit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim newId As eUnit
        If aoNewUnit Is Nothing Then _
                            newId = eUnit.None Else newId = aoNewUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, aiOldUnit, newId, abUseNewArray)
    End Function
    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Single,
                                            ByRef afNewValue() As Single,
                                            ByVal aoOldUnit As Unit,
                                            ByVal aoNewUnit As Unit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim oldId As eUnit
        ' Both ends get the same mapping of Nothing to eUnit.None.
        If aoOldUnit Is Nothing Then _
                    oldId = eUnit.None Else oldId = aoOldUnit.ID
        Dim newId As eUnit
        If aoNewUnit Is Nothing Then _
                            newId = eUnit.None Else newId = aoNewUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, oldId, newId, abUseNewArray)
    End Function

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Double,
                                       ByRef afNewValue As Double,
                                       ByVal aiOldUnit As eUnit,
                                       ByVal aoNewUnit As Unit) As Boolean
        ' As in the single-precision overload, a Nothing unit throws NullReferenceException.
        Return ConvertUnit(afOldValue, afNewValue, aiOldUnit, aoNewUnit.ID)
    End Function
    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <returns>Returns true if the operation was successful. </returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Double,
                                       ByRef afNewValue As Double,
                                       ByVal aoOldUnit As Unit,
                                       ByVal aiNewUnit As eUnit) As Boolean
        Return ConvertUnit(afOldValue, afNewValue, aoOldUnit.ID, aiNewUnit)
    End Function

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Double,
                                       ByRef afNewValue As Double,
                                       ByVal aoOldUnit As Unit,
                                       ByVal aoNewUnit As Unit) As Boolean
        Return ConvertUnit(afOldValue, afNewValue, aoOldUnit.ID, aoNewUnit.ID)
    End Function

    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Double,
                                            ByRef afNewValue() As Double,
                                            ByVal aiOldUnit As eUnit,
                                            ByVal aoNewUnit As Unit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim newId As eUnit
        ' Nothing is mapped to eUnit.None, as in the single-precision array overloads.
        If aoNewUnit Is Nothing Then _
                            newId = eUnit.None Else newId = aoNewUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, aiOldUnit, newId, abUseNewArray)
    End Function

    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Double,
                                            ByRef afNewValue() As Double,
                                            ByVal aoOldUnit As Unit,
                                            ByVal aiNewUnit As eUnit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim oldId As eUnit
        If aoOldUnit Is Nothing Then _
                    oldId = eUnit.None Else oldId = aoOldUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, oldId, aiNewUnit, abUseNewArray)
    End Function
    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aoOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aoNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Double,
                                            ByRef afNewValue() As Double,
                                            ByVal aoOldUnit As Unit,
                                            ByVal aoNewUnit As Unit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        Dim oldId As eUnit
        If aoOldUnit Is Nothing Then _
                    oldId = eUnit.None Else oldId = aoOldUnit.ID
        Dim newId As eUnit
        If aoNewUnit Is Nothing Then _
                            newId = eUnit.None Else newId = aoNewUnit.ID
        Return ConvertUnitArray(
            afOldValue, afNewValue, oldId, newId, abUseNewArray)
    End Function

    ''' <summary>
    ''' Check if instance is allocated. Create new instance.
    ''' </summary>
    Private Shared Sub CheckInstance()
        ' Creates the instance on first use; its constructor fills moUnits and moCategories. If
        ' the constructor throws, moUnitConversion stays Nothing and the next call tries the load
        ' again.
        If moUnitConversion Is Nothing Then _
            moUnitConversion = New UnitConversion
    End Sub
#End Region 'Public Functions

#Region "Constructor"

    ''' <summary>
    ''' Standard constructor, reads the units and categories from the embedded 'Units.xml'.
    ''' </summary>
    Private Sub New()
        ' Fills the shared fields rather than instance fields, so the instance itself carries no
        ' data.
        Dim mbcat As UnitCategory
        Dim maCategories() As UnitCategory
        Dim oStream As IO.Stream
        Dim moXMLDoc As New XmlDocument
        Dim xnNodeList As XmlNodeList

        ' reads unit list tree
        Try
            ' The manifest name is the root namespace plus the file name. If no resource has that
            ' name, the stream is Nothing and Load throws.
            oStream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("LORDATIX.Units.xml")
            moXMLDoc.Load(oStream)
            oStream.Close()

            xnNodeList = moXMLDoc.SelectNodes("Units/Unit")
            ' Count - 1 yields an empty array when the file has no Unit elements.
            ReDim moUnits(xnNodeList.Count - 1)
            For i As Integer = 0 To xnNodeList.Count - 1 Step 1
                ' The position in moUnits follows document order, and lookups index by eUnit, so
                ' the file order decides which unit each ID reaches.
                moUnits(i) = New Unit(xnNodeList.Item(i))
            Next

            xnNodeList = moXMLDoc.SelectNodes("Units/Category")
            ReDim maCategories(xnNodeList.Count - 1)
            For i As Integer = 0 To xnNodeList.Count - 1 Step 1
                ' @iID must hold the numeric value of the category as text. A missing attribute
                ' makes SelectSingleNode return Nothing, and the Value access then throws.
                mbcat = New UnitCategory(CType(xnNodeList _
                                               .Item(i) _
                                               .SelectSingleNode("@iID") _
                                               .Value, eUnitCategory), xnNodeList _
                                                                       .Item(i) _
                                                                       .SelectSingleNode(
                                                                           "@sName") _
                                                                       .Value)
                maCategories(i) = mbcat
            Next

            ' Wrapped read-only so callers of Categories cannot replace entries; the UnitCategory
            ' objects themselves are shared.
            moCategories = New ObjectModel.ReadOnlyCollection(Of UnitCategory)(maCategories)
        Finally
            oStream = Nothing
            xnNodeList = Nothing
            moXMLDoc = Nothing
        End Try
    End Sub

#End Region

#Region "Core conversion"

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in single precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Single,
                                       ByRef afNewValue As Single,
                                       ByVal aiOldUnit As eUnit,
                                       ByVal aiNewUnit As eUnit) As Boolean
        ' Loads the tables before moUnits is indexed below.
        CheckInstance()
        Dim lbSuccess As Boolean
        Dim liResult As Integer
        Dim ltParameters As ConversionParameters
        ' Identical units copy the value without a native call and without a category check, so
        ' any valid ID converts to itself.
        If aiOldUnit = aiNewUnit Then
            afNewValue = afOldValue
            lbSuccess = True
        Else
            ' Units of different categories never reach the native library. liResult stays 0, the
            ' function returns False and afNewValue keeps its previous value. An ID outside
            ' moUnits throws IndexOutOfRangeException.
            If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
                ltParameters.iOldUnit = aiOldUnit
                ltParameters.iNewUnit = aiNewUnit
                ltParameters.fOldValue = afOldValue
                ' fNewValue is seeded with the caller's value, but it is only copied back when the
                ' native call returns 1.
                ltParameters.fNewValue = afNewValue
                liResult = uncv_dll(ltParameters)
            End If
            ' Any result other than 1 counts as failure.
            If liResult = 1 Then
                afNewValue = ltParameters.fNewValue
                lbSuccess = True
            End If
        End If
        Return lbSuccess
    End Function

    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValues">The original quantity as array in single precision.</param>
    ''' <param name="afNewValues">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValues() As Single,
                                            ByRef afNewValues() As Single,
                                            ByVal aiOldUnit As eUnit,
                                            ByVal aiNewUnit As eUnit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        CheckInstance()
        Dim lbSuccess As Boolean
        Dim liResult As Integer
        ' Equal units with a separate target only need a copy. CopyTo throws if afNewValues is
        ' shorter than afOldValues, and it leaves the extra elements of a longer target untouched.
        If abUseNewArray And aiOldUnit = aiNewUnit Then
            afOldValues.CopyTo(afNewValues, afNewValues.GetLowerBound(0))
            liResult = 1
        ElseIf moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category And
                afOldValues.Length = afNewValues.Length Then
            ' This branch is also reached when the units are equal but abUseNewArray is False; the
            ' native call then runs with identical units. Both arrays must have equal length even
            ' for in-place results. Because And does not short-circuit, afNewValues.Length is read
            ' even when the categories differ, so a Nothing target throws.
            If abUseNewArray Then
                ' Flag 1: results go to afNewValues and afOldValues is kept.
                liResult = uncvarr_dll(1, aiOldUnit, aiNewUnit, afOldValues.Length, afOldValues, afNewValues)
            Else
                ' Flag 0: results are written back into afOldValues.
                liResult = uncvarr_dll(0, aiOldUnit, aiNewUnit, afOldValues.Length, afOldValues, afNewValues)
            End If
        End If
        ' Different categories or unequal lengths leave liResult at 0 and yield False without
        ' touching either array.
        If liResult = 1 Then
            lbSuccess = True
        Else
            lbSuccess = False
        End If
        Return lbSuccess
    End Function

    ''' <summary>
    ''' Converts a single value from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as value in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnit(ByVal afOldValue As Double,
                                       ByRef afNewValue As Double,
                                       ByVal aiOldUnit As eUnit,
                                       ByVal aiNewUnit As eUnit) As Boolean
        ' Same flow as the single-precision ConvertUnit, using ConversionParametersD and
        ' uncv_dll_dp.
        CheckInstance()
        Dim lbSuccess As Boolean
        Dim liResult As Integer
        Dim ltParameters As ConversionParametersD
        If aiOldUnit = aiNewUnit Then
            afNewValue = afOldValue
            lbSuccess = True
        Else
            ' Different categories skip the native call, so the result is False and afNewValue
            ' keeps its previous value.
            If moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category Then
                ltParameters.iOldUnit = aiOldUnit
                ltParameters.iNewUnit = aiNewUnit
                ltParameters.fOldValue = afOldValue
                ltParameters.fNewValue = afNewValue
                liResult = uncv_dll_dp(ltParameters)
            End If
            If liResult = 1 Then
                afNewValue = ltParameters.fNewValue
                lbSuccess = True
            End If
        End If
        Return lbSuccess
    End Function

    ''' <summary>
    ''' Converts an array of values from one unit to any other defined
    ''' by the same dimensional category. 
    ''' </summary>
    ''' <param name="afOldValue">The original quantity as array in double precision.</param>
    ''' <param name="afNewValue">The converted quantity.</param>
    ''' <param name="aiOldUnit">The current unit of the current quantity.</param>
    ''' <param name="aiNewUnit">The new unit of the current quantity.</param>
    ''' <param name="abUseNewArray">If True, then the original array will be
    ''' maintained and the new array will be updated with the
    ''' conversion results. Otherwise, the original will be updated with the
    ''' conversion results instead.
    ''' </param>
    ''' <returns>True if successful.</returns>
    Public Shared Function ConvertUnitArray(ByRef afOldValue() As Double,
                                            ByRef afNewValue() As Double,
                                            ByVal aiOldUnit As eUnit,
                                            ByVal aiNewUnit As eUnit,
                                            ByVal abUseNewArray As Boolean) As Boolean
        CheckInstance()
        Dim lbSuccess As Boolean
        Dim liResult As Integer
        ' Same rules as the single-precision array overload. The copy needs a target at least as
        ' long as the source, and the native branch needs equal lengths.
        If abUseNewArray And aiOldUnit = aiNewUnit Then
            afOldValue.CopyTo(afNewValue, afNewValue.GetLowerBound(0))
            liResult = 1
        ElseIf moUnits(aiOldUnit).Category = moUnits(aiNewUnit).Category And
                afOldValue.Length = afNewValue.Length Then
            If abUseNewArray Then
                ' Flag 1 keeps afOldValue and fills afNewValue.
                liResult = uncvarr_dll_dp(1, aiOldUnit, aiNewUnit, afOldValue.Length, afOldValue, afNewValue)
            Else
                ' Flag 0 writes the results back into afOldValue.
                liResult = uncvarr_dll_dp(0, aiOldUnit, aiNewUnit, afOldValue.Length, afOldValue, afNewValue)
            End If
        End If
        If liResult = 1 Then
            lbSuccess = True
        Else
            lbSuccess = False
        End If
        Return lbSuccess
    End Function

#End Region

#Region "Structures"


    ''' <summary>Structure for the conversion of a single value</summary>
    Private Structure ConversionParameters
#Region "members"
        ''' <summary>Old unit to convert from</summary>
        Public iOldUnit As eUnit

        ''' <summary>New unit to convert to</summary>
        Public iNewUnit As eUnit

        ''' <summary>Value to convert from as type Single
        ''' </summary>
        Public fOldValue As Single

        ''' <summary>Value to convert to</summary>
        Public fNewValue As Single
#End Region '"members"
    End Structure 'unit_conv_struc

    ''' <summary>Structure for the conversion of a single value in double precision</summary>
    Private Structure ConversionParametersD
#Region "members"
        ''' <summary>Old unit to convert from</summary>
        Public iOldUnit As eUnit

        ''' <summary>New unit to convert to</summary>
        Public iNewUnit As eUnit

        ''' <summary>Value to convert from as type Double
        ''' </summary>
        Public fOldValue As Double

        ''' <summary>Value to convert to</summary>
        Public fNewValue As Double
#End Region '"members"
    End Structure 'unit_conv_struc_D
#End Region

End Class 'UnitConversion
