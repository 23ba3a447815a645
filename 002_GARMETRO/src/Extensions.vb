' Extension methods that the view models, behaviors and converters call: tables built from resource
' rows and back, walks of the visual tree, Base64 images and a dispatcher pump.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Public Module Extensions

    ''' <summary>
    ''' One string column per key of the rows. The value columns (dependentColumns) are typed
    ''' Double, and so are the sort columns whose values all read as numbers, so that sorting and
    ''' charts treat them as numbers; a value that does not read as a number is left empty there.
    ''' The independent column, if named, is always present.
    ''' </summary>
    <Extension>
    Public Function ToDataTable(rows As IEnumerable(Of Dictionary(Of String, String)), sortColumns As String(), dependentColumns As String(), independentColumn As String) As DataTable
        Dim table As New DataTable()
        Dim names = rows.SelectMany(Function(r) r.Keys).Distinct().ToList()
        If Not String.IsNullOrEmpty(independentColumn) AndAlso Not names.Contains(independentColumn) Then names.Add(independentColumn)
        Dim number As Double
        For Each name In names
            Dim isNumber = (dependentColumns IsNot Nothing AndAlso dependentColumns.Contains(name)) OrElse
                (sortColumns IsNot Nothing AndAlso sortColumns.Contains(name) AndAlso rows.All(Function(r) Not r.ContainsKey(name) OrElse Double.TryParse(r(name), number)))
            table.Columns.Add(name, If(isNumber, GetType(Double), GetType(String)))
        Next
        For Each row In rows
            Dim dataRow = table.NewRow()
            For Each pair In row
                If table.Columns(pair.Key).DataType Is GetType(String) Then
                    dataRow(pair.Key) = pair.Value
                ElseIf Double.TryParse(pair.Value, number) Then
                    dataRow(pair.Key) = number
                End If
            Next
            table.Rows.Add(dataRow)
        Next
        Return table
    End Function

    ''' <summary>
    ''' One row as column name and text, as the resource readers give rows.
    ''' </summary>
    <Extension>
    Public Function ToDictionary(row As DataRow) As Dictionary(Of String, String)
        Return row.Table.Columns.Cast(Of DataColumn).ToDictionary(Function(c) c.ColumnName, Function(c) row(c).ToString())
    End Function

    <Extension>
    Public Function TryFindParent(Of T As Windows.DependencyObject)(child As Windows.DependencyObject) As T
        Dim parent = If(TypeOf child Is Visual, VisualTreeHelper.GetParent(child), Windows.LogicalTreeHelper.GetParent(child))
        If parent Is Nothing Then Return Nothing
        Return If(TryCast(parent, T), parent.TryFindParent(Of T)())
    End Function

    <Extension>
    Public Function TryFindChild(Of T As Windows.DependencyObject)(parent As Windows.DependencyObject) As T
        For i = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
            Dim child = VisualTreeHelper.GetChild(parent, i)
            Dim found = If(TryCast(child, T), child.TryFindChild(Of T)())
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Extension>
    Public Function ToBase64String(bytes As Byte()) As String
        Return Convert.ToBase64String(bytes)
    End Function

    ''' <summary>
    ''' The element as drawn, as a PNG image in Base64.
    ''' </summary>
    <Extension>
    Public Function ToBase64String(element As Windows.FrameworkElement) As String
        Dim bitmap As New RenderTargetBitmap(CInt(element.ActualWidth), CInt(element.ActualHeight), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(element)
        Dim encoder As New PngBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(bitmap))
        Using stream As New IO.MemoryStream()
            encoder.Save(stream)
            Return Convert.ToBase64String(stream.ToArray())
        End Using
    End Function

    <Extension>
    Public Function ToBitmapImageFromBase64String(text As String) As BitmapImage
        If String.IsNullOrEmpty(text) Then Return Nothing
        Dim image As New BitmapImage()
        image.BeginInit()
        image.CacheOption = BitmapCacheOption.OnLoad
        image.StreamSource = New IO.MemoryStream(Convert.FromBase64String(text))
        image.EndInit()
        Return image
    End Function

    <Extension>
    Public Function ToObservableCollection(Of T)(items As IEnumerable(Of T)) As ObservableCollection(Of T)
        Return New ObservableCollection(Of T)(items)
    End Function

    ''' <summary>
    ''' Runs the work already queued on the dispatcher down to background priority.
    ''' </summary>
    <Extension>
    Public Sub DoEvents(dispatcher As Dispatcher)
        dispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                       End Sub))
    End Sub
End Module
