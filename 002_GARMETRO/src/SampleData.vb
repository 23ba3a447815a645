' Provides fixed chart data: a simple series and a stacked series, each built once on first
' request and then shared. Both are ObservableCollections, so a caller that changes one changes
' what all later callers receive.
Imports Microsoft.VisualBasic
Public Class SampleData

    'DataItem定義
    Public Class DataItem
        Public Property Name As String
        Public Property Value As Integer
    End Class
    'StackedDataItem定義
    Public Class StackedDataItem
        Public Property Name As String
        Public Property Value1 As Integer
        Public Property Value2 As Integer
        Public Property Value3 As Integer
    End Class

    'データは保持しておく
    Private Shared _SampleData As System.Collections.ObjectModel.ObservableCollection(Of DataItem)
    Private Shared _StackedSampleData As System.Collections.ObjectModel.ObservableCollection(Of StackedDataItem)

    '併せてDataItem生成関数 
    Public Shared Function GetChartSampleData() As System.Collections.ObjectModel.ObservableCollection(Of DataItem)
        ' Built lazily, so every caller gets the same instance of three items, data1 to data3,
        ' valued 60, 70 and 55.
        If IsNothing(_SampleData) Then
            _SampleData = New System.Collections.ObjectModel.ObservableCollection(Of DataItem)
            _SampleData.Add(New DataItem With {.Name = "data1", .Value = 60})
            _SampleData.Add(New DataItem With {.Name = "data2", .Value = 70})
            _SampleData.Add(New DataItem With {.Name = "data3", .Value = 55})

        End If
        Return _SampleData
    End Function
    'StackedDataItem生成　関数 
    Public Shared Function GetStackedChartSampleData() As System.Collections.ObjectModel.ObservableCollection(Of StackedDataItem)
        ' Same pattern for stacked charts: each item carries three values, for example data1
        ' stacks 60, 70 and 80 for a total of 210.
        If IsNothing(_StackedSampleData) Then
            _StackedSampleData = New System.Collections.ObjectModel.ObservableCollection(Of StackedDataItem)
            _StackedSampleData.Add(New StackedDataItem With {.Name = "data1", .Value1 = 60, .Value2 = 70, .Value3 = 80})
            _StackedSampleData.Add(New StackedDataItem With {.Name = "data2", .Value1 = 70, .Value2 = 50, .Value3 = 40})
            _StackedSampleData.Add(New StackedDataItem With {.Name = "data3", .Value1 = 55, .Value2 = 45, .Value3 = 35})
        End If
        Return _StackedSampleData
    End Function
End Class
