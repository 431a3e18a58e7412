' Lists the two PPF format versions as enumeration values, numbered from 1 rather than 0.
Imports LORDATIX.Profiles.IO.Helpers
Imports Ames.DataStreamLibrary
Imports Ames.DataStreamLibrary.Compression
Imports LORDATIX.Common
Imports LORDATIX.Units
Imports LORDATIX.Features.Segmentation
Imports LORDATIX.Profiles.Tables

Public Enum PpfVersion
	Version105 = 1
	Version106 = 2
End Enum
