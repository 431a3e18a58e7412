Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Undefined is zero, so a new or unset field of this type reads as Undefined.
''' </summary>
Public Enum eSurfaceType As Integer

  ''' <summary>
  ''' Surface Type is not defined.
  ''' </summary>
  Undefined = 0

  ''' <summary>
  ''' Surface Type is concrete.
  ''' </summary>
  Concrete = 1

  ''' <summary>
  ''' Surface Type is Asphalt.
  ''' </summary>
  Asphalt = 2

  ''' <summary>
  ''' Surface Type is Unppaved or dirt.
  ''' </summary>
  Unpaved = 3

End Enum
