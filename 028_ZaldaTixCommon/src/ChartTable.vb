' Holds tabular chart data as a list of column titles and a parallel list of value arrays, one
' array per column, and writes it out as tab-separated text. ToTextWriter writes a header line and
' then one line per row, up to the longest column, leaving shorter columns blank. If
' LeaveOutStatus is set, rows whose flag is not zero are skipped.
Imports System.Collections.ObjectModel

Public NotInheritable Class ChartTable
    Private moTitles As New List(Of String)
    Private moValues As New List(Of Array)
    ''' <summary>
    ''' One flag per row index. A value of 0 means the row is written, and any other value leaves it
    ''' out.
    ''' </summary>
    Private mai_LeaveOut() As Integer

#Region " Properties "
    Public ReadOnly Property Titles() As IList(Of String)
        Get
            Return moTitles
        End Get
    End Property
    Public ReadOnly Property Values() As IList(Of Array)
        Get
            Return moValues
        End Get
    End Property
    Public Property LeaveOutStatus() As Integer()
        Get
            Return mai_LeaveOut
        End Get
        Set(ByVal value As Integer())
            mai_LeaveOut = value
        End Set
    End Property

#End Region

#Region " Methods "
    Public Sub ToTextWriter(ByVal aoTextWriter As IO.TextWriter)

        Dim liMaxIndex As Integer
        ' Finds the highest upper bound across the columns. For columns of lengths 3 and 5, the
        ' bounds 2 and 4 give rows 0 through 4, and rows 3 and 4 are blank in the first column.
        ' Values needs at least one array per title, or moValues(liCol) fails below.
        For liIndex As Integer = 0 To moValues.Count - 1
            liMaxIndex = Math.Max(liMaxIndex, moValues(liIndex).GetUpperBound(0))
        Next

        With aoTextWriter

            'output the column titles
            For liIndex As Integer = 0 To moTitles.Count - 1
                ' The Integer is converted to Boolean, so any index other than 0 is true and a tab
                ' goes before every title except the first.
                If liIndex Then .Write(LORDATIX.ControlChars.Tab)
                .Write(moTitles(liIndex))
            Next
            .WriteLine()

            'output the data
            If LeaveOutStatus Is Nothing Then
                For liRow As Integer = 0 To liMaxIndex
                    For liCol As Integer = 0 To moTitles.Count - 1
                        ' Columns shorter than the longest one leave their value empty.
                        If liRow < moValues(liCol).Length Then
                            .Write(CStr(moValues(liCol).GetValue(liRow)))
                        End If
                        If liCol < moTitles.Count - 1 Then
                            .Write(LORDATIX.ControlChars.Tab)
                        Else
                            .WriteLine()
                        End If
                    Next
                Next
            Else
                For liRow As Integer = 0 To liMaxIndex
                    ' LeaveOutStatus must have at least liMaxIndex + 1 entries, or this index goes
                    ' out of range.
                    If LeaveOutStatus(liRow) = 0 Then
                        For liCol As Integer = 0 To moTitles.Count - 1
                            If liRow < moValues(liCol).Length Then
                                .Write(CStr(moValues(liCol).GetValue(liRow)))
                            End If
                            If liCol < moTitles.Count - 1 Then
                                .Write(LORDATIX.ControlChars.Tab)
                            Else
                                .WriteLine()
                            End If
                        Next
                    End If
                Next
            End If

        End With

    End Sub
#End Region


End Class

''' <summary>
''' Contains a collection of ChartTable objects.
''' </summary>
Public NotInheritable Class ChartTableCollection
    Inherits Collection(Of ChartTable)

End Class
