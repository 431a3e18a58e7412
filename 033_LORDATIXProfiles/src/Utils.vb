' Draws a 48 by 48 elevation thumbnail of a DataFile's total section. It draws one blue line per
' profile, with all profiles on a shared vertical scale, and then turns the white background
' transparent. Any exception is caught, and whatever bitmap exists at that point is returned, or
' Nothing if none was created.
Imports System.Drawing

Public Class Utils

    Public Shared Function CreateThumbnail(ByVal aoFile As DataFile) As Bitmap

        Dim loGraphics As Graphics = Nothing
        Dim thumbnail As Bitmap = Nothing
        Dim loPen As Pen = Nothing

        Try

            loPen = New Pen(Color.RoyalBlue, 1)

            thumbnail = New Bitmap(48, 48, Imaging.PixelFormat.Format32bppArgb)

            loGraphics = Graphics.FromImage(thumbnail)
            loGraphics.Clear(Color.White)
            ' Flipping y and then shifting by 1 - 48 = -47 maps y to 47 - y, so value 0 lands on
            ' the bottom row and 47 on the top.
            loGraphics.ScaleTransform(1.0F, -1.0F)
            loGraphics.TranslateTransform(0.0F, 1 - thumbnail.Height)

            Dim section = aoFile.Sections.TotalSection

            Dim minElevation As Single
            Dim maxElevation As Single
            Dim elevationArray() As Single

            Dim minMaxList As List(Of Single)

            Dim elevationArrayList As List(Of Single())

            Dim pointCount As Integer = section.Length
            ' Horizontal step per point: with 470 points it is 0.1 pixel, so many neighbouring
            ' segments round to the same pixels.
            Dim dx As Single = 47.0F / pointCount

            elevationArrayList = New List(Of Single())(aoFile.Profiles.Count)
            minMaxList = New List(Of Single)(2 * aoFile.Profiles.Count)

            For Each profile In aoFile.Profiles

                elevationArray = aoFile.GetElevationArray(profile.Key, section.StartIndex, section.StopIndex, profile.Elevation.Unit.ID)
                elevationArrayList.Add(elevationArray)

                minMaxList.Add(elevationArray.Min())
                minMaxList.Add(elevationArray.Max())

            Next

            ' With no profiles, Min on the empty list throws, and the caught exception leaves a
            ' white bitmap that was never made transparent.
            minElevation = minMaxList.Min()
            maxElevation = minMaxList.Max()

            For profileIndex = 0 To elevationArrayList.Count - 1

                Dim x1 As Integer = -1
                Dim y1 As Integer = -1
                Dim x2 As Integer = -1
                Dim y2 As Integer = -1

                elevationArray = elevationArrayList(profileIndex)
                ' Every profile gets the same overall minimum and maximum, so heights can be
                ' compared between profiles rather than each one filling the full height.
                Arrays.NormalizeInPlace(elevationArray, minElevation, maxElevation, 0, 47)

                For index = 1 To elevationArray.Length - 1

                    Dim loc1 As Integer = CInt((index - 1) * dx)
                    Dim elev1 As Integer = CInt(elevationArray(index - 1))
                    Dim loc2 As Integer = CInt(index * dx)
                    Dim elev2 As Integer = CInt(elevationArray(index))

                    ' A segment whose rounded ends match the previously drawn one is skipped.
                    If loc1 <> x1 OrElse elev1 <> y1 OrElse loc2 <> x2 OrElse elev2 <> y2 Then

                        x1 = loc1
                        y1 = elev1
                        x2 = loc2
                        y2 = elev2

                        loGraphics.DrawLine(loPen, x1, y1, x2, y2)

                    End If

                Next index

            Next profileIndex

            thumbnail.MakeTransparent(Color.White)

        Catch ex As Exception

        Finally

            ' The pen and graphics are disposed here, while the bitmap passes to the caller.
            If loPen IsNot Nothing Then loPen.Dispose()
            If loGraphics IsNot Nothing Then loGraphics.Dispose()

        End Try

        Return thumbnail

    End Function

End Class
