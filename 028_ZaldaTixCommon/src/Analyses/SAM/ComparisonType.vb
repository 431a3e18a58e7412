' Wraps a stored integer as a comparison kind and turns each kind into a localized display name.
Imports ZaldaTix.Languages
Imports LORDATIX.Properties

Namespace Analyses.SAM

   Public NotInheritable Class ComparisonType
      Inherits TGInt32

      ''' <summary>
      ''' The numbers are explicit and not sequential; GetValue and SetValue pass them straight
      ''' through miValue.
      ''' </summary>
      Public Enum eComparisonType As Integer
         None = 0
         RawProfile = 12
         Profilograph = 3
         RollingStraightedge = 4
      End Enum

      Public Sub New(aiID As Int32)
         ID = aiID
         DataType = eDataType.DTInheritedInt32
         moReady.Push(True)
      End Sub

      Public Function GetValue() As eComparisonType
         Return miValue
      End Function

      Public Sub SetValue(Value As eComparisonType)
         miValue = Value
      End Sub

      Public Overloads Function ToString() As String
         Return ToString(GetValue)
      End Function

      ''' <summary>
      ''' Any value outside the four listed kinds falls through the Select Case and yields an empty
      ''' string.
      ''' </summary>
      Public Overloads Shared Function ToString(Value As eComparisonType) As String
         Select Case Value
            Case eComparisonType.None
               Return Strings.None
            Case eComparisonType.Profilograph
               Return Strings.AnalysisProfilograph
            Case eComparisonType.RawProfile
               Return Strings.Profile
            Case eComparisonType.RollingStraightedge
               Return Strings.AnalysisStraightedge
         End Select

         Return ""
      End Function

   End Class

End Namespace
