' Value-type bundle of one selected file, section and profile, together with wavelength filter
' inputs. Title is built from the file and profile names. Because it is a structure, setting a
' property on a copy leaves the original unchanged.
Imports LORDATIX.Profiles

Public Structure ExpandedSelection
#Region " Public Properties "
    Public Property File As File
        Get
            Return mo_File
        End Get
        Set(ByVal Value As File)
            mo_File = Value
        End Set
    End Property
    Private mo_File As File
    Public Property Section As Section
        Get
            Return mo_Section
        End Get
        Set(ByVal Value As Section)
            mo_Section = Value
        End Set
    End Property
    Private mo_Section As Section
    Public Property Profile As Profile
        Get
            Return mo_Profile
        End Get
        Set(ByVal Value As Profile)
            mo_Profile = Value
        End Set
    End Property
    Private mo_Profile As Profile
    Public ReadOnly Property Title As String
        Get
            ' File must be set, since it is dereferenced in both branches. With a profile, the
            ' result is the file name plus " - " plus the profile name, e.g. "Run1 - Left".
            If Profile Is Nothing Then
                Return File.Name
            Else
                Return File.Name & " - " & Profile.Name.GetValue
            End If
        End Get
    End Property
    Public Property WavelengthFilterInputs As LORDATIX.WavelengthFilterInputs
        Get
            Return mo_WavelengthFilterInputs
        End Get
        Set(ByVal Value As LORDATIX.WavelengthFilterInputs)
            mo_WavelengthFilterInputs = Value
        End Set
    End Property
    Private mo_WavelengthFilterInputs As LORDATIX.WavelengthFilterInputs
#End Region

End Structure
