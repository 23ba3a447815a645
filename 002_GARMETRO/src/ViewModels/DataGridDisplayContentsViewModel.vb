Imports System.Windows.Controls
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports Livet

Namespace ViewModels
Public Class DataGridDisplayContentsViewModel
    Inherits HeavyDisplayContentsViewModelBase

    Public Sub New(viewContents As Models.ViewContents)
        MyBase.New(viewContents)
    End Sub

    Public ReadOnly Property FontSizeValue As Double
        Get
            Return Me.ViewContents.GetFontSize(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property ForegroundValue As System.Windows.Media.Color
        Get
            Return Me.ViewContents.GetForeground(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property FontFamilyValue As FontFamily
        Get
            Return Me.ViewContents.GetFontFamily(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property FontStyleValue As FontStyle
        Get
            Return Me.ViewContents.GetFontStyle(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property FontWeightValue As FontWeight
        Get
            Return Me.ViewContents.GetFontWeight(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property UseAutoScroll As Boolean
        Get
            Return Me.ViewContents.UseAutoScroll
        End Get
    End Property

    Public ReadOnly Property AutoScrollInterval As Integer?
        Get
            Return ViewContents.GetAutoScrollInterval(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property AutoScrollRowCount As Integer?
        Get
            Return Me.ViewContents.GetAutoScrollRowCount(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property AutoPositionOffset As Integer
        Get
            Return Me.ViewContents.GetAutoPositionOffset(Me.BindData)
        End Get
    End Property

    ''' <summary>
    ''' Auto-positioning is off whenever auto-scroll is on, so only one of them moves the grid.
    ''' </summary>
    Public ReadOnly Property UseAutoPosition As Boolean
        Get
            Return Not Me.UseAutoScroll AndAlso ViewContents.IsAutoPosition
        End Get
    End Property

    ''' <summary>
    ''' Only the font properties are re-announced. The auto-scroll values are read where they are
    ''' used, so the AutoScrollableBehavior keeps the interval and row count it was created with.
    ''' </summary>
    Public Overrides Sub SetBindData(data As Dictionary(Of String, String))
        MyBase.SetBindData(data)
        Me.RaisePropertyChanged(NameOf(Me.FontSizeValue))
        Me.RaisePropertyChanged(NameOf(Me.ForegroundValue))
        Me.RaisePropertyChanged(NameOf(Me.FontFamilyValue))
        Me.RaisePropertyChanged(NameOf(Me.FontStyleValue))
        Me.RaisePropertyChanged(NameOf(Me.FontWeightValue))
    End Sub

    Private Property DataGrid As DataGrid

    Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
        MyBase.SetBindDatas(datas)
        ' Scrolls to the last row first, forces layout, then scrolls back to the target. Because
        ' ScrollIntoView moves only as far as needed, arriving from below leaves the target at the
        ' top of the view. The target is the configured start index plus AutoPositionOffset,
        ' floored at 0: start 10 with offset -3 shows row 7, and start 1 with offset -3 shows row
        ' 0.
        Dim positionAction = New Action(Sub()
                                            If Not IsNothing(Me.DataGrid.Items) AndAlso
                                               Me.DataGrid.Items.Count > 0 Then
                                                Dim index = Me.ViewContents.GetAutoPositionStartIndex(datas) + Me.AutoPositionOffset
                                                Me.DataGrid.ScrollIntoView(Me.DataGrid.Items.Cast(Of Object).LastOrDefault)
                                                Me.DataGrid.UpdateLayout()
                                                Me.DataGrid.ScrollIntoView(Me.DataGrid.Items(If(index > 0, Math.Min(index, Me.DataGrid.Items.Count - 1), 0)))
                                            End If
                                        End Sub)
        ' On the first call the grid is built on the UI thread. The Loaded handler added here runs
        ' the positionAction of this first call, with the rows passed then.
        If IsNothing(Me.DataGrid) Then
            DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                     Me.CreateFrameworkElement()
                                                     If Me.UseAutoPosition Then
                                                         AddHandler Me.DataGrid.Loaded, Sub(obj, e) positionAction()
                                                     End If
                                                 End Sub)
        End If
        If Not IsNothing(datas) AndAlso
           datas.Any Then
            Dim itemsView As DataView
            ' Sorting applies only when a sort column is set and the first row has a key of that
            ' name. The direction comes from the order setting's default value, True giving ASC,
            ' and the sort expression is the column name followed by ASC or DESC.
            If Not IsNothing(Me.ViewContents.SortBindSetting.BindColmun) AndAlso
               datas.Any AndAlso
               datas.First.TryGetValue(Me.ViewContents.SortBindSetting.BindColmun.ColumnName, Nothing) Then
                itemsView = datas.ToDataTable({Me.ViewContents.SortBindSetting.BindColmun.ColumnName}, Nothing, "").DefaultView
                Dim direction = If(CType(Me.ViewContents.OrderBindSetting.DefaultValue, Boolean), "ASC", "DESC")
                itemsView.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & direction
            Else
                itemsView = datas.ToDataTable(Nothing, Nothing, "").DefaultView
            End If

            ' UpdateLayout lets the grid generate its columns and rows for the new view before
            ' they are adjusted. If the grid is not yet loaded, these steps are left to the Loaded
            ' handlers.
            DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                     Me.DataGrid.ItemsSource = itemsView
                                                     Me.DataGrid.UpdateLayout()
                                                     If Me.DataGrid.IsLoaded Then
                                                         If Me.UseAutoPosition Then positionAction()
                                                         Me.SettingDataGridColumnsVisibility()
                                                         Me.SettingDataGridColumnsTextAlignment()
                                                     End If
                                                 End Sub)
        Else
            ' Null or empty input clears the grid rather than keeping the previous rows.
            DispatcherHelper.UIDispatcher.Invoke(Sub() Me.DataGrid.ItemsSource = Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid only once. Later calls return the cached instance with its handlers and
    ''' behavior already attached.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        If IsNothing(Me.DataGrid) Then
            Dim element As New DataGrid()
            Me.SetBaseValue(element, True)
            element.SetValue(FrameworkElement.DataContextProperty, Me)
            ' Resource references look up the cell and header styles by key in the surrounding
            ' resources and follow them if they change.
            element.SetResourceReference(DataGrid.CellStyleProperty, "PartsDataGridCellStyle")
            element.SetResourceReference(DataGrid.ColumnHeaderStyleProperty, "PartsDataGridColumnHeaderStyle")

            element.SetBinding(Control.FontSizeProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.FontSizeValue)),
                                                   .Mode = BindingMode.OneWay})

            ' Foreground needs a Brush, so the Color is converted.
            element.SetBinding(Control.ForegroundProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.ForegroundValue)),
                                                   .Mode = BindingMode.OneWay,
                                                   .Converter = New Data.ColorToBrushConverter()})

            element.SetBinding(Control.FontFamilyProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.FontFamilyValue)),
                                                   .Mode = BindingMode.OneWay})

            element.SetBinding(Control.FontStyleProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.FontStyleValue)),
                                                   .Mode = BindingMode.OneWay})

            element.SetBinding(Control.FontWeightProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.FontWeightValue)),
                                                   .Mode = BindingMode.OneWay})

            element.IsReadOnly = True

            ' Width and Height bind by path to the DataContext, which is this view model.
            element.SetBinding(FrameworkElement.WidthProperty, "Width")
            element.SetBinding(FrameworkElement.HeightProperty, "Height")

            Me.DataGrid = element

            ' The behavior is added only at creation, with the interval and row count read at that
            ' moment.
            If Me.UseAutoScroll Then
                System.Windows.Interactivity.Interaction.GetBehaviors(element).Add(
                    New AutoScrollableBehavior(Me.AutoScrollInterval,
                                               Me.AutoScrollRowCount))
            End If

            AddHandler element.Loaded, AddressOf OnLoadedDataGrid
            AddHandler element.LoadingRow, AddressOf OnLoadingNowDataGrid
            AddHandler element.AutoGeneratedColumns, AddressOf OnAutoGenerateColumnsDataGrid
        End If
        Return Me.DataGrid
    End Function

    Private Sub OnLoadedDataGrid(sender As Object, e As EventArgs)
        Me.SettingDataGridColumnsVisibility()
        Me.SettingDataGridColumnsTextAlignment()
    End Sub

    ''' <summary>
    ''' Display formats are applied before headers are renamed because both find a column's settings
    ''' by its header text. That text still equals the data column name until
    ''' SettingDataGridColumnsHeaderName replaces it.
    ''' </summary>
    Private Sub OnAutoGenerateColumnsDataGrid(sender As Object, e As EventArgs)
        Me.SettingDataGridColumnsDisplayFormat()
        Me.SettingDataGridColumnsHeaderName()
    End Sub

    ''' <summary>
    ''' Matches each column to its settings by its data column name and collapses those marked
    ''' invisible. It never sets a column back to visible, and with no column settings nothing
    ''' changes.
    ''' </summary>
    Private Sub SettingDataGridColumnsVisibility()

        If Not IsNothing(Me.ViewContents.ViewContentsColumnProperties) AndAlso
           Me.ViewContents.ViewContentsColumnProperties.Any Then
            For Each column As DataGridColumn In Me.DataGrid.Columns
                Dim columnName = column.SortMemberPath
                Dim property_ = Me.ViewContents.ViewContentsColumnProperties.FirstOrDefault(Function(c)
                                                                                                Return c.ColumnDefinition?.ColumnName = columnName
                                                                                            End Function)
                If Not IsNothing(property_) AndAlso
                   Not property_.IsVisible Then
                    column.Visibility = Visibility.Collapsed
                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Every text column gets a fresh cell style with a 30-unit left margin, plus a text alignment
    ''' when it has settings. A column's CellStyle takes precedence over the grid's
    ''' PartsDataGridCellStyle for that column, and columns of other types are left alone.
    ''' </summary>
    Private Sub SettingDataGridColumnsTextAlignment()

        If Not IsNothing(Me.ViewContents.ViewContentsColumnProperties) AndAlso
           Me.ViewContents.ViewContentsColumnProperties.Any Then

            For Each column As DataGridColumn In Me.DataGrid.Columns
                Dim marginStyle As New Style()
                marginStyle.Setters.Add(New Setter(FrameworkElement.MarginProperty, New Thickness(30, 0, 0, 0)))
                If TypeOf (column) Is DataGridTextColumn Then
                    Dim textColumn = CType(column, DataGridTextColumn)

                    Dim columnName = column.SortMemberPath

                    Dim property_ = Me.ViewContents.ViewContentsColumnProperties.FirstOrDefault(Function(c)
                                                                                                    Return c.ColumnDefinition?.ColumnName = columnName
                                                                                                End Function)
                    If IsNothing(property_) Then
                        textColumn.CellStyle = marginStyle
                    Else
                        marginStyle.Setters.Add(New Setter(TextBlock.TextAlignmentProperty, property_.HorizontalAlignment))
                        textColumn.CellStyle = marginStyle
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A column keeps its data name as its header when it has no settings or a blank HeaderName.
    ''' </summary>
    Private Sub SettingDataGridColumnsHeaderName()

        If Not IsNothing(Me.ViewContents.ViewContentsColumnProperties) AndAlso
           Me.ViewContents.ViewContentsColumnProperties.Any Then
            For Each column As DataGridColumn In Me.DataGrid.Columns

                If TypeOf (column) Is DataGridTextColumn Then
                    Dim textColumn = CType(column, DataGridTextColumn)
                    Dim columnName = CStr(column.Header)
                    Dim property_ = Me.ViewContents.ViewContentsColumnProperties.FirstOrDefault(Function(c)
                                                                                                    Return c.ColumnDefinition?.ColumnName = columnName
                                                                                                End Function)
                    textColumn.Header = If(IsNothing(property_) OrElse String.IsNullOrWhiteSpace(property_.HeaderName), columnName, property_.HeaderName)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A DisplayFormat of 0 leaves the column's binding untouched. Any other value wraps the
    ''' column's existing binding in a MultiBinding whose converter receives the format as its
    ''' parameter.
    ''' </summary>
    Private Sub SettingDataGridColumnsDisplayFormat()

        If Not IsNothing(Me.ViewContents.ViewContentsColumnProperties) AndAlso
           Me.ViewContents.ViewContentsColumnProperties.Any Then
            For Each column As DataGridColumn In Me.DataGrid.Columns
                Dim columnName = CStr(column.Header)
                Dim property_ = Me.ViewContents.ViewContentsColumnProperties.FirstOrDefault(Function(c)
                                                                                                Return c.ColumnDefinition?.ColumnName = columnName
                                                                                            End Function)
                If Not IsNothing(property_) AndAlso
                   property_.DisplayFormat <> 0 Then
                    Dim formatBinding = New MultiBinding() With {.Converter = New Data.DisplayFormatConverter(),
                                                                 .ConverterParameter = CType(property_.DisplayFormat, [Enum])}
                    formatBinding.Bindings.Add(CType(column, DataGridTextColumn).Binding)
                    formatBinding.NotifyOnSourceUpdated = True
                    CType(column, DataGridTextColumn).Binding = formatBinding
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' LoadingRow fires as each row container is prepared, including recycled ones, so the colour
    ''' is recomputed for whichever item the row now shows.
    ''' </summary>
    Private Sub OnLoadingNowDataGrid(sender As Object, e As DataGridRowEventArgs)
        Me.SettingDataGridRowBackgroundColor(e.Row)
    End Sub

    ''' <summary>
    ''' Builds a header-to-text map for the row by pairing the grid column at position i with the
    ''' DataRow value at the same position, so the grid's column order must match the table's. The
    ''' colour for that map comes from the conditions, and with no conditions the row background is
    ''' not touched.
    ''' </summary>
    Private Sub SettingDataGridRowBackgroundColor(row As DataGridRow)
        If Me.ViewContents.DataGridRowBackgroundColorBindSetting.Conditions.Any Then
            Dim rowView = CType(row.Item, System.Data.DataRowView)
            Dim datas = New Dictionary(Of String, String)()
            For i = 0 To Me.DataGrid.Columns.Count - 1
                Dim columnName = CStr(Me.DataGrid.Columns.ElementAt(i).Header)
                Dim value = rowView.Row.ItemArray(i).ToString
                datas.Add(columnName, value)
            Next
            row.Background = New SolidColorBrush(Me.ViewContents.GetDataGridRowBackgroundColor(datas))
        End If
    End Sub

End Class
End Namespace
