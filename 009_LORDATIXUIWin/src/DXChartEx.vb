''' <summary>
''' DX chart class with extended functionality.
''' </summary>
Public NotInheritable Class DXChartEx
	Inherits DevExpress.XtraCharts.ChartControl

	''' <summary>
	''' Clears all data from the chart, including series, points and data source.
	''' </summary>
	Public Sub ClearData()
		' Batches the changes so the chart redraws once at EndUpdate.
		Series.BeginUpdate()
		DataSource = Nothing

		For Each loSeries As DevExpress.XtraCharts.Series In Series
			loSeries.DataSource = Nothing
			loSeries.Points.Clear()
		Next

		' Series are removed only after the loop, so the enumeration never sees the collection
		' change.
		Series.Clear()
		Series.EndUpdate()
	End Sub

	''' <summary>
	''' Exports the chart as an image to the clipboard.
	''' </summary>
	Public Function ExportToClipboard() As Boolean
		Try
			Using loImage As Image = ExportToImage()
				Clipboard.SetImage(loImage)
				Return True
			End Using
		Catch loEx As Exception
			' Any failure gives False, including a Nothing image from ExportToImage.
			Return False
		End Try
	End Function

	''' <summary>
	''' Exports the chart as an image.
	''' </summary>
	Public Overloads Function ExportToImage() As Image
		Using loMem As New IO.MemoryStream
			Try
				MyBase.ExportToImage(loMem, System.Drawing.Imaging.ImageFormat.Png)
				' On an export error the exception is swallowed and the function returns Nothing.
				Return New Bitmap(loMem)
			Catch loEx As Exception
			Finally
				loMem.Close()
			End Try
		End Using
	End Function

	''' <summary>
	''' Formats a numeric axis for the annotations.
	''' </summary>
	Public Shared Sub FormatAxisAnnotation(aoAxis As DevExpress.XtraCharts.Axis2D)
		aoAxis.NumericOptions.Format = DevExpress.XtraCharts.NumericFormat.Number

		Dim ldGridSpacing As Double = aoAxis.GridSpacing

		' Precision follows grid spacing: 0.05 gives 2 decimals, 0.5 gives 1 and 5 gives 0. A
		' spacing of zero or below gets 5.
		If (ldGridSpacing < 0.0001) Then
			aoAxis.NumericOptions.Precision = 5

		ElseIf (ldGridSpacing < 0.001) Then
			aoAxis.NumericOptions.Precision = 4

		ElseIf (ldGridSpacing < 0.01) Then
			aoAxis.NumericOptions.Precision = 3

		ElseIf (ldGridSpacing < 0.1) Then
			aoAxis.NumericOptions.Precision = 2

		ElseIf (ldGridSpacing < 1.0) Then
			aoAxis.NumericOptions.Precision = 1

		Else
			aoAxis.NumericOptions.Precision = 0
		End If
	End Sub

	''' <summary>
	''' Formats a DateTime axis for the annotations.
	''' </summary>
	Public Shared Sub FormatDateTimeAxis(aoAxis As DevExpress.XtraCharts.Axis2D)
		aoAxis.NumericOptions.Format = DevExpress.XtraCharts.NumericFormat.Number

		Dim ldGridSpacing As Double = aoAxis.GridSpacing

		' Same thresholds as FormatAxisAnnotation; only the numeric options are set.
		If (ldGridSpacing < 0.0001) Then
			aoAxis.NumericOptions.Precision = 5

		ElseIf (ldGridSpacing < 0.001) Then
			aoAxis.NumericOptions.Precision = 4

		ElseIf (ldGridSpacing < 0.01) Then
			aoAxis.NumericOptions.Precision = 3

		ElseIf (ldGridSpacing < 0.1) Then
			aoAxis.NumericOptions.Precision = 2

		ElseIf (ldGridSpacing < 1.0) Then
			aoAxis.NumericOptions.Precision = 1

		Else
			aoAxis.NumericOptions.Precision = 0
		End If
	End Sub

	''' <summary>
	''' Renders the chart synchronously.
	''' </summary>
	''' <remarks>The DX chart does not perform a complete update until it is rendered</remarks>
	Public Sub Render()
		Using loMem As New IO.MemoryStream
			Try
				' The exported image is discarded. Exporting forces the complete update, and
				' export errors are ignored.
				MyBase.ExportToImage(loMem, System.Drawing.Imaging.ImageFormat.Png)
			Catch loEx As Exception
			Finally
				loMem.Close()
			End Try
		End Using
	End Sub

	''' <summary>
	''' Sets the specified axis to encompass the data range.
	''' </summary>
	Public Shared Sub SetAxisRange(aoAxis As DevExpress.XtraCharts.AxisBase)
		'With the AlwaysShowZeroLevel = True option turned off (the default setting) the plot area will be
		'scaled so that it exactly encompasses the data. This setting is useful to insure that even when
		'the underlying report data is scaled to the graphing area, there will be enough space above and below
		'the data so that the upper-most and lower-most labels are not clipped off.
		If (Not aoAxis.Range.AlwaysShowZeroLevel) Then
			' Example with spacing 10: a minimum of 23 becomes 10, and -23 becomes -30, because
			' Truncate rounds toward zero before one step is subtracted.
			aoAxis.Range.MinValueInternal = aoAxis.GridSpacing * (Math.Truncate(aoAxis.Range.MinValueInternal / aoAxis.GridSpacing) - 1)
		End If

		' With spacing 10, a maximum of 87 becomes 90, and 80, already on a grid line, also
		' becomes 90.
		aoAxis.Range.MaxValueInternal = aoAxis.GridSpacing * (Math.Truncate(aoAxis.Range.MaxValueInternal / aoAxis.GridSpacing) + 1)
	End Sub

	''' <summary>
	''' Changes the chart size based on the screen resolution.
	''' </summary>
	Public Sub SetSize(afWidthInches As Single, afHeightInches As Single)
		Dim loGraphics As Graphics

		Try
			loGraphics = CreateGraphics()
			' At 96 DPI, 2 by 1.5 inches gives 192 by 144 pixels; CInt rounds fractional results.
			Size = New Size(CInt(afWidthInches * loGraphics.DpiX), CInt(afHeightInches * loGraphics.DpiY))
		Finally
			If (loGraphics IsNot Nothing) Then
				loGraphics.Dispose()
				loGraphics = Nothing
			End If
		End Try
	End Sub
End Class
