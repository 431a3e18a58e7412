''' <summary>
''' Storage structure to hold the extreme values (minimum or maximum) of an array. 
''' The value of the minimum or maximum, as well as the associated index value are stored.
''' </summary>
''' <typeparam name="T">Object type.</typeparam>
Public Structure ArrayExtreme(Of T As IComparable(Of T))

	''' <summary>
	''' As a structure, a default instance has Index 0. The -1 meaning "no data" is set only by
	''' Arrays.Minimum and Arrays.Maximum. Copies are independent, so setting Index on a copy
	''' leaves the original unchanged.
	''' </summary>
	Private miIndex As Integer
	Private moValue As T

	''' <summary>
	''' Integer value of the index.
	''' </summary>
	''' <returns>Zero-based index value.</returns>
	Public Property Index As Integer
		Get
			Return miIndex
		End Get
		Set(ByVal value As Integer)
			miIndex = value
		End Set
	End Property

	''' <summary>
	''' Value at array index.
	''' </summary>
	''' <returns>Value.</returns>
	Public Property Value As T
		Get
			Return moValue
		End Get
		Set(ByVal value As T)
			moValue = value
		End Set
	End Property

	''' <overloads>
	''' Creates and initializes a new instance of the ArrayExtreme structure.
	''' </overloads>
	Public Sub New(ByVal aiIndex As Integer, ByVal aoValue As T)

		Index = aiIndex
		Value = aoValue

	End Sub

End Structure
