' Returns an empty ObservableCollection at once and fills it later, one item per
' background-priority dispatcher post, so a long list appears gradually instead of blocking the
' binding.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Threading
Imports Livet

Namespace Data
Public Class AsyncItemsConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If IsNothing(value) Then Return Nothing

        Dim ret As New ObservableCollection(Of Object)
        ' The value must implement IList. Items are queued one by one in list order at Background
        ' priority, which runs after input and rendering work.
        For Each item In CType(value, IList)
            DispatcherHelper.UIDispatcher.BeginInvoke(
                New Action(
                Sub()
                    ret.Add(item)
                End Sub), DispatcherPriority.Background)
        Next

        ' The collection is still empty here; items show up as the queued posts run.
        Return ret

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
