' Holds the four precision/bias outputs in the inherited property collection, keyed by a private
' enum, and exposes each one as a typed property. The constructor registers the properties; only
' bias and precision get millimeter units.
Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.PB
	Public NotInheritable Class Result
		Inherits TGClass

#Region " Nested Types "

		''' <summary>
		''' The values start at 1 and set the property IDs used by Properties.Add and This.
		''' </summary>
		Private Enum eProperty
			Bias = 1
			Precision
			BiasClassification
			PrecisionClassification
		End Enum

#End Region

#Region " Public Properties "

		''' <summary>
		''' Returns the stored property by ID; the public accessors cast it to the type registered
		''' in the constructor.
		''' </summary>
		Private ReadOnly Property This(aiID As eProperty) As IProperty
			Get
				Return Properties(aiID)
			End Get
		End Property

		Public ReadOnly Property Precision As TGSingle
			Get
				Return CType(This(eProperty.Precision), TGSingle)
			End Get
		End Property

		Public ReadOnly Property Bias As TGSingle
			Get
				Return CType(This(eProperty.Bias), TGSingle)
			End Get
		End Property

		Public ReadOnly Property BiasClassification As TGInt32
			Get
				Return CType(This(eProperty.BiasClassification), TGInt32)
			End Get
		End Property

		Public ReadOnly Property PrecisionClassification As TGInt32
			Get
				Return CType(This(eProperty.PrecisionClassification), TGInt32)
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New()
			' Each ID registers with an empty name, and its data type must match the cast in its
			' accessor.
			Properties.Add(eProperty.Bias, "", eDataType.DTSingle)
			Properties.Add(eProperty.Precision, "", eDataType.DTSingle)
			Properties.Add(eProperty.BiasClassification, "", eDataType.DTInt32)
			Properties.Add(eProperty.PrecisionClassification, "", eDataType.DTInt32)

			' The classifications are integers and get no units.
			Bias.InitializeUnits(eUnit.Millimeters)
			Precision.InitializeUnits(eUnit.Millimeters)
		End Sub

#End Region

	End Class
End Namespace
