' Copies a DataFile by writing it as PPF into memory and reading it back, and builds a standalone
' PPF file from one named section. The section writer works on such a copy: it crops the
' elevations, joints, event markers and route to the section, renumbers their indices from zero,
' and writes the result to a path or stream. The processor given to the constructor is passed to
' the PPF reader for every copy.
Imports LORDATIX.Collections
Imports LORDATIX.GlobalHelpers
Imports LORDATIX.Units

Public NotInheritable Class WriterHelpers

  Private ReadOnly _processor As DataFileProcessor

  Public Sub New(aProcessor As DataFileProcessor)
    _processor = aProcessor
  End Sub


  ''' <summary>
  ''' Create truncates any existing file at aTarget. Any exception, whether from opening or writing,
  ''' makes the function return False.
  ''' </summary>
  Public Function WriteSectionAsFile(aSource As DataFile, aSectionKey As String, aTarget As String) As Boolean
    'Options: FileMode.Append is valid only in conjunction with System.IO.FileAccess.Write and cannot be specified together with CreateNew, Create, 
    'or Truncate. Including Append returns an ArgumentException; 
    Try
      Using lStream As System.IO.FileStream = System.IO.File.Open(aTarget, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read)
        Return WriteSectionAsFile(aSource, aSectionKey, lStream)
      End Using
    Catch
    End Try
  End Function

  ''' <summary>
  ''' Round-trips the source through PPFWriter and PPFReader in a memory stream, so the copy holds
  ''' what the PPF format carries. It returns Nothing, disposing any partial copy, when either step
  ''' does not return 1 or throws.
  ''' </summary>
  Public Function CopyFile(aSourceFile As DataFile) As DataFile

    Dim lTarget As DataFile = Nothing
    Try
      Using lStream As New System.IO.MemoryStream
        Dim lWriter As New IO.PPFWriter
        Dim lResult As Int32 = lWriter.Write(aSourceFile, lStream)
        If lResult = 1 Then
          ' Rewinds so the reader starts at the data just written.
          lStream.Position = 0
          lTarget = New DataFile
          Dim lReader As New IO.PPFReader
          lResult = lReader.Read(lTarget, lStream, _processor)
          If lResult <> 1 Then
            If lTarget IsNot Nothing Then
              lTarget.Dispose()
            End If
            lTarget = Nothing
          End If
        End If
      End Using
    Catch
      If lTarget IsNot Nothing Then
        lTarget.Dispose()
      End If
      lTarget = Nothing
    End Try
    Return lTarget

  End Function

  ''' <summary>
  ''' The section must exist in both the source and the copy under the same key. It returns False on
  ''' any failed lookup, copy or write, and the copy is disposed in every case.
  ''' </summary>
  Public Function WriteSectionAsFile(aSource As DataFile, aSectionKey As String, aTarget As System.IO.Stream) As Boolean

    Dim lSourceSection As Section = Nothing
    If aSource.Sections.TryGetValue(aSectionKey, lSourceSection) = False Then
      Return False
    End If
    Using lFile As DataFile = Me.CopyFile(aSource)
      If lFile Is Nothing Then
        Return False
      End If
      Dim lSection As Section = Nothing
      If lFile.Sections.TryGetValue(aSectionKey, lSection) = False Then
        Return False
      End If
      ' Ready stays False while the copy is edited and is set again before writing. The new GUID
      ' key separates the cropped file from its source.
      lFile.Ready = False
      lFile.Key.SetValue(Guid.NewGuid.ToString("D"))
      'change the key
      lFile.Thumbnail = Nothing
      lFile.RouteThumbnail = Nothing

      ' Distances are read from the source, whose indices are unchanged by the cropping.
      Dim lDistanceOffset As Double = aSource.Distance.GetValue(lSourceSection.StartIndex)
      lFile.AddHistoryItem("Cropped: " & lDistanceOffset & " to " & aSource.Distance.GetValue(lSourceSection.StopIndex) & aSource.Distance.Unit.ToString(UnitFormat.LongNameSpaceAndParantheses))

      lFile.DistanceOffset.SetValue(lDistanceOffset, aSource.Distance.Unit.ID)
      ' Removes every other section, walking backward so that RemoveAt does not shift entries not
      ' yet visited.
      For lIndex As Int32 = lFile.Sections.Count - 1 To 0 Step -1
        If lFile.Sections(lIndex) IsNot lSection Then
          lFile.Sections.RemoveAt(lIndex)
        End If
      Next
      lFile.DefaultSectionKey.SetValue(aSectionKey)
      Dim lRoute As PointD() = lSection.Route
      If lRoute?.Length > 0 Then
        Dim lArray(lRoute.Length - 1) As Double
        For lIndex As Int32 = 0 To lRoute.Length - 1
          lArray(lIndex) = lRoute(lIndex).X
        Next
        lFile.RouteCoordinateX.SetValues(lArray)
        For lIndex As Int32 = 0 To lRoute.Length - 1
          lArray(lIndex) = lRoute(lIndex).Y
        Next
        lFile.RouteCoordinateY.SetValues(lArray)
      End If
      lFile.StartLatitude.SetValue(lSection.StartLatitude)
      lFile.StartLongitude.SetValue(lSection.StartLongitude)
      lFile.StopLatitude.SetValue(lSection.StopLatitude)
      lFile.StopLongitude.SetValue(lSection.StopLongitude)
      For Each lProfile In lFile.Profiles
        Dim lValues As Single() = lProfile.Elevation.GetValues(lSection.StartIndex, lSection.StopIndex, lProfile.Elevation.Unit.ID)
        lProfile.Elevation.SetValues(lValues)
        ' Joints outside the section are removed and the rest are shifted like the markers below.
        For lIndex As Int32 = lProfile.Joints.Count - 1 To 0 Step -1
          Dim lJoint As Joint = lProfile.Joints(lIndex)
          If lJoint.LocationIndex.GetValue < lSection.StartIndex Or
             lJoint.LocationIndex.GetValue > lSection.StopIndex Then
            lProfile.Joints.RemoveAt(lIndex)
          Else
            lJoint.LocationIndex.SetValue(lJoint.LocationIndex.GetValue - lSection.StartIndex)
          End If
        Next
      Next
      Dim lEventMarker As EventMarker
      For lIndex As Int32 = lFile.EventMarkers.Count - 1 To 0 Step -1
        lEventMarker = lFile.EventMarkers(lIndex)
        ' A marker inside the section moves back by StartIndex. With a section from 100 to 299, a
        ' marker at 150 becomes 50 and one at 300 is removed.
        If lEventMarker.PointIndex.GetValue < lSection.StartIndex Or
           lEventMarker.PointIndex.GetValue > lSection.StopIndex Then
          lFile.EventMarkers.Remove(lEventMarker.Key.GetValue)
        Else
          lEventMarker.PointIndex.Add(-lSection.StartIndex)
        End If
      Next
      lSection.Type.SetValue(eSectionType.Full)
      lSection.StartIndex = 0
      ' The source section supplies the span because lSection.StartIndex has just been set to 0.
      ' For 100 to 299 this gives 0 to 199 and 200 points.
      lSection.StopIndex = lSourceSection.StopIndex - lSourceSection.StartIndex
      lFile.NumPoints.SetValue(lSourceSection.StopIndex - lSourceSection.StartIndex + 1)
      ' The distance and milepost arrays are rebuilt for the new point count once NumPoints is
      ' set.
      lFile.CreateDistanceArray()
      lFile.CreateMilepostArray()
      lFile.Ready = True
      Dim lWriter As New IO.PPFWriter
      If lWriter.Write(lFile, aTarget) <> 1 Then Return False
    End Using
    Return True

  End Function

End Class
