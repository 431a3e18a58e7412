Imports System.Collections.ObjectModel

''' <summary>
''' A ChartTable contains data series and they are meant to be plotted against a shared X axis.
''' </summary>
Public NotInheritable Class ChartTable

#Region "Fields"

    ''' <summary>
    ''' A collection of data labels. Connects to data series.
    ''' </summary>
    Private _Titles As New Collection(Of String)

    ''' <summary>
    ''' Collection of arrays containing data. Connects to data labels.
    ''' </summary>
    Private _Values As New Collection(Of Array)

    ''' <summary>
    ''' Whether each data point should be left out from subsequent analyses
    ''' </summary>
    Private _LeaveOutStatus() As Integer

#End Region

#Region "Properties"

    ''' <summary>
    ''' A collection of data labels. Connects to data series.
    ''' </summary>
    Public ReadOnly Property Titles As IList(Of String)
        Get
            ' Returns the live collection, so items added by callers land in this table. Titles(i)
            ' labels Values(i), so the two must grow in step.
            Return _Titles
        End Get
    End Property

    ''' <summary>
    ''' Collection of arrays containing data. Connects to data labels.
    ''' </summary>
    Public ReadOnly Property Values As IList(Of Array)
        Get
            ' Returns the live collection. Each array added here needs a title added at the same
            ' index.
            Return _Values
        End Get
    End Property

    ''' <summary>
    ''' Whether each point should be left out from subsequent analyses
    ''' </summary>
    ''' <value>0 = not left out, 1 = left out</value>
    Public Property LeaveOutStatus As Integer()
        Get
            Return _LeaveOutStatus
        End Get
        Set(value As Integer())
            ' Stores the given array itself, so later changes made through the caller's reference
            ' show here.
            _LeaveOutStatus = value
        End Set
    End Property

#End Region


End Class
