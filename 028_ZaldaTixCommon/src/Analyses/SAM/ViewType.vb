' Holds the selected results view as an integer-backed property, casting between the stored Int32
' and eViewType. It also maps each view to a localized label. SetValue and GetValue only cast, so
' the enum's implicit numbering is what gets stored.
Namespace Analyses.SAM
Public NotInheritable Class ViewType
    Inherits LORDATIX.Properties.TGInt32

	Public Sub New(aiID As Integer)
		ID = aiID
		DataType = LORDATIX.Properties.eDataType.DTInheritedInt32
		moReady.Push(True)
	End Sub

	Public Function GetValue() As eViewType
		' No range check is made: an integer with no matching member still casts, and ToString
		' then falls to Case Else.
		Return CType(miValue, eViewType)
	End Function

	Public Sub SetValue(Value As eViewType)
		miValue = CInt(Value)
	End Sub

	Public Overrides Function ToString() As String
			Return ToString(GetValue())
		End Function

		Public Overloads Shared Function ToString(Value As ViewType.eViewType) As String
			Select Case Value
			Case eViewType.Inputs
				Return Languages.Strings.Inputs
			Case eViewType.FixedResults
				Return Languages.Strings.FixedInterval
			Case eViewType.ContinuousShortResults
				Return Languages.Strings.ShortContinuous
			Case eViewType.ContinuousLongResults
				Return Languages.Strings.LongContinuous
			Case eViewType.Grinding
				Return Languages.Strings.Grinding
			Case eViewType.HistogramLong
				Return Languages.Strings.HistogramResultsLong
			Case eViewType.HistogramShort
				Return Languages.Strings.HistogramResultsShort
			' The SecondResults views reuse their primary counterparts' labels, so a label alone
			' does not distinguish them.
			Case eViewType.SecondResultsContinuousLong
				Return Languages.Strings.LongContinuous
			Case eViewType.SecondResultsContinuousShort
				Return Languages.Strings.ShortContinuous
			Case eViewType.SecondResultsFixedInterval
				Return Languages.Strings.FixedInterval
			Case eViewType.SecondResultsHistogramLong
				Return Languages.Strings.HistogramResultsLong
			Case eViewType.SecondResultsHistogramShort
				Return Languages.Strings.HistogramResultsShort
			Case Else
				Return ""
			End Select
		End Function

	''' <summary>
	''' Members are numbered from Undefined = 0, so HistogramShort is stored as 6 and
	''' SecondResultsFixedInterval as 12. Inserting or reordering members changes what stored
	''' integers mean.
	''' </summary>
	Public Enum eViewType
		Undefined

        Inputs

        FixedResults

        ContinuousShortResults

        ContinuousLongResults

        Grinding

        HistogramShort

        HistogramLong

        SecondResultsContinuousShort

        SecondResultsHistogramShort

        SecondResultsContinuousLong

        SecondResultsHistogramLong

        SecondResultsFixedInterval

        End Enum


End Class
End Namespace
