Namespace Global.LORDATIX
''' <summary>
''' This is stored as a Byte. Unknown is the default value 0, so an uninitialized field reads as
''' Unknown rather than Yes.
''' </summary>
Public Enum eYesNo As Byte
  'note this is mainly being used as an implicit true/false switch
  'no calling routine should do a check to see if the value is nEither eNo or eYes,
  'but instead should see if it is eYes.
  Unknown

  Yes

  No
End Enum
End Namespace
