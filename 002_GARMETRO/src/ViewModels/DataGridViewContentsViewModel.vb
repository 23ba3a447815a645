' Provides the editor view model for a table part. It wraps each table appearance setting of a
' ViewContents model in its own setting view model and builds a disabled DataGrid preview bound to
' those wrappers. Each wrapper is created on first access and then cached. BindSettings collects
' those same cached instances into one list, so an edit made through that list is the value the
' preview binding reads. CreateFrameworkElement sets the grid's DataContext to this object so the
' binding paths resolve here, and it fills the rows with sample data once the UI dispatcher is
' idle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GARMETRO.Data
Imports GARMETRO.My.Resources
Imports Livet
Imports Livet.Messaging.IO
Imports Livet.Commands
Imports Models
Imports System.ComponentModel

Namespace ViewModels
Public Class DataGridViewContentsViewModel
    Inherits ViewContentsViewModelBase

    ''' <summary>
    ''' Every setting wrapper below receives the PropertyChangeAction passed in here, together with
    ''' the ViewContents model, through the base class.
    ''' </summary>
    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            ' The list is built on the first read and reused afterwards. Its order is the order in
            ' which consumers enumerate the settings. VisibilityBindSetting and the two animation
            ' settings are inherited from ViewContentsViewModelBase.
            If IsNothing(_BindSettings) Then

                _BindSettings = New List(Of IBindSettingViewModel)
                _BindSettings.Add(FontSizeBindSetting)
                _BindSettings.Add(ForegroundBindSetting)
                _BindSettings.Add(FontFamilyBindSetting)
                _BindSettings.Add(FontStyleBindSetting)
                _BindSettings.Add(FontWeightBindSetting)
                _BindSettings.Add(DataGridHeadBackGroundColorBindSetting)
                _BindSettings.Add(DataGridRowBackGroundColorBindSetting)
                _BindSettings.Add(DataGridHeadVisibleBindSetting)
                _BindSettings.Add(ColumnPropertiesSetting)
                _BindSettings.Add(SortBindSetting)
                _BindSettings.Add(OrderBindSetting)
                _BindSettings.Add(AutoScrollBindSetting)
                _BindSettings.Add(AutoPositionBindSetting)
                _BindSettings.Add(VisibilityBindSetting)
                _BindSettings.Add(RotateAnimationBindSetting)
                _BindSettings.Add(BlinkAnimationBindSetting)

            End If
            Return _BindSettings
        End Get
    End Property


    ''' <summary>
    ''' Each setting property follows the same pattern. On the first read it creates a wrapper from
    ''' a resource label, the matching ViewContents setting and PropertyChangeAction, then caches it
    ''' in the backing field. Later reads and the BindSettings list therefore share one instance.
    ''' </summary>
    Private _FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
    Public ReadOnly Property FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
        Get
            If IsNothing(_FontSizeBindSetting) Then _FontSizeBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.FontSize, ViewContents.FontSizeBindSetting, PropertyChangeAction)
            Return _FontSizeBindSetting
        End Get
    End Property

    ''' <summary>
    ''' Color settings use BindSettingViewModel, which takes a fourth constructor argument that is
    ''' passed as Nothing here. The preview converts the stored Color into a brush.
    ''' </summary>
    Private _ForegroundBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property ForegroundBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            If IsNothing(_ForegroundBindSetting) Then _ForegroundBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.FontColor, ViewContents.ForegroundBindSetting, PropertyChangeAction, Nothing)
            Return _ForegroundBindSetting
        End Get
    End Property

    Private _FontFamilyBindSetting As ValueBindSettingViewModel(Of Media.FontFamily)
    Public ReadOnly Property FontFamilyBindSetting As ValueBindSettingViewModel(Of Media.FontFamily)
        Get
            If IsNothing(_FontFamilyBindSetting) Then _FontFamilyBindSetting = New ValueBindSettingViewModel(Of Media.FontFamily)(My.Resources.Resources.FontFamily, ViewContents.FontFamilyBindSetting, PropertyChangeAction)
            Return _FontFamilyBindSetting
        End Get
    End Property

    Private _FontStyleBindSetting As ValueBindSettingViewModel(Of FontStyle)
    Public ReadOnly Property FontStyleBindSetting As ValueBindSettingViewModel(Of FontStyle)
        Get
            If IsNothing(_FontStyleBindSetting) Then _FontStyleBindSetting = New ValueBindSettingViewModel(Of FontStyle)(My.Resources.Resources.FontStyle, ViewContents.FontStyleBindSetting, PropertyChangeAction)
            Return _FontStyleBindSetting
        End Get
    End Property

    Private _FontWeightBindSetting As ValueBindSettingViewModel(Of FontWeight)
    Public ReadOnly Property FontWeightBindSetting As ValueBindSettingViewModel(Of FontWeight)
        Get
            If IsNothing(_FontWeightBindSetting) Then _FontWeightBindSetting = New ValueBindSettingViewModel(Of FontWeight)(My.Resources.Resources.FontWeight, ViewContents.FontWeightBindSetting, PropertyChangeAction)
            Return _FontWeightBindSetting
        End Get
    End Property

    Private _DataGridHeadBackGroundColorBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property DataGridHeadBackGroundColorBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            If IsNothing(_DataGridHeadBackGroundColorBindSetting) Then _DataGridHeadBackGroundColorBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.DataGridHeadBackgroundColor, ViewContents.DataGridHeadBackgroundColorBindSetting, PropertyChangeAction, Nothing)
            Return _DataGridHeadBackGroundColorBindSetting
        End Get
    End Property

    Private _DataGridRowBackGroundColorBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property DataGridRowBackGroundColorBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            If IsNothing(_DataGridRowBackGroundColorBindSetting) Then _DataGridRowBackGroundColorBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.DataGridRowColor, ViewContents.DataGridRowBackgroundColorBindSetting, PropertyChangeAction, Nothing)
            Return _DataGridRowBackGroundColorBindSetting
        End Get
    End Property


    Private _DataGridHeadVisibleBindSetting As ValueBindSettingViewModel(Of Boolean)
    Public ReadOnly Property DataGridHeadVisibleBindSetting As ValueBindSettingViewModel(Of Boolean)
        Get
            If IsNothing(_DataGridHeadVisibleBindSetting) Then _DataGridHeadVisibleBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsVisibleHeader, ViewContents.DataGridHeadVisibleBindSetting, PropertyChangeAction)
            Return _DataGridHeadVisibleBindSetting
        End Get
    End Property

    ''' <summary>
    ''' Sorting uses ColmunBindSettingViewModel typed on String, unlike the plain value wrappers
    ''' around it.
    ''' </summary>
    Private _SortBindSetting As ColmunBindSettingViewModel(Of String)
    Public ReadOnly Property SortBindSetting As ColmunBindSettingViewModel(Of String)
        Get
            If IsNothing(_SortBindSetting) Then _SortBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.Sort, ViewContents.SortBindSetting, PropertyChangeAction)
            Return _SortBindSetting
        End Get
    End Property

    Private _OrderBindSetting As ValueBindSettingViewModel(Of Boolean)
    Public ReadOnly Property OrderBindSetting As ValueBindSettingViewModel(Of Boolean)
        Get
            If IsNothing(_OrderBindSetting) Then _OrderBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.Order, ViewContents.OrderBindSetting, PropertyChangeAction)
            Return _OrderBindSetting
        End Get
    End Property

    ''' <summary>
    ''' One wrapper edits two model settings, the scroll interval and the row count, so both appear
    ''' as a single entry in BindSettings.
    ''' </summary>
    Private _AutoSrollBindSetting As AutoScrollBindSetting
    Public ReadOnly Property AutoScrollBindSetting As AutoScrollBindSetting
        Get
            If IsNothing(_AutoSrollBindSetting) Then _AutoSrollBindSetting = New AutoScrollBindSetting(My.Resources.Resources.AutoScroll, ViewContents.AutoScrollIntervalBindSetting, ViewContents.AutoScrollRowCountBindSetting, PropertyChangeAction)
            Return _AutoSrollBindSetting
        End Get
    End Property

    Private _AutoPositionBindSetting As AutoPositionBindSettingViewModel(Of Integer)
    Public ReadOnly Property AutoPositionBindSetting As AutoPositionBindSettingViewModel(Of Integer)
        Get
            If IsNothing(_AutoPositionBindSetting) Then _AutoPositionBindSetting = New AutoPositionBindSettingViewModel(Of Integer)(My.Resources.Resources.AutoPosition, ViewContents.AutoPositionBindSetting, PropertyChangeAction, Nothing)
            Return _AutoPositionBindSetting

        End Get
    End Property

    ''' <summary>
    ''' The column setting receives the whole ViewContents, not one of its settings, and it also
    ''' gets Nothing as its last argument.
    ''' </summary>
    Private _ColumnProperties As ColumnPropertySettingViewModel
    Public ReadOnly Property ColumnPropertiesSetting As ColumnPropertySettingViewModel
        Get
            If IsNothing(_ColumnProperties) Then _ColumnProperties = New ColumnPropertySettingViewModel(My.Resources.Resources.ColumnSetting, ViewContents, PropertyChangeAction, Nothing)
            Return _ColumnProperties
        End Get
    End Property

    ''' <summary>
    ''' Builds a new DataGrid on each call. Nothing here keeps a reference to it, so the returned
    ''' element belongs to the caller.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement

        Dim DataGrid = New DataGrid()
        SetBaseValue(DataGrid, True)

        ' Every binding below uses a relative path, so it resolves against this view model. The
        ' paths are plain strings: renaming a setting property breaks its binding without a
        ' compile error, and WPF only reports a binding failure at run time.
        DataGrid.SetValue(FrameworkElement.DataContextProperty, Me)

        ' The grid is disabled so the preview cannot be selected, edited or scrolled by the user
        ' inside the designer.
        DataGrid.IsEnabled = False
        ' The styles are set as dynamic resource references. They are looked up through the
        ' element's resource tree once it is placed, and they follow any later replacement of
        ' those resources.
        DataGrid.SetResourceReference(DataGrid.CellStyleProperty, "PartsDataGridCellStyle")
        DataGrid.SetResourceReference(DataGrid.ColumnHeaderStyleProperty, "PartsDataGridColumnHeaderStyle")

        ' OneWay means the grid shows each DefaultValue and never writes back, so the settings
        ' remain the only place these values change.
        DataGrid.SetBinding(DataGrid.FontSizeProperty, New Binding() With {.Path = New PropertyPath("FontSizeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        ' Foreground needs a Brush, so the stored Color passes through ColorToBrushConverter.
        DataGrid.SetBinding(DataGrid.ForegroundProperty, New Binding() With {.Path = New PropertyPath("ForegroundBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New ColorToBrushConverter()})
        DataGrid.SetBinding(DataGrid.FontFamilyProperty, New Binding() With {.Path = New PropertyPath("FontFamilyBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        DataGrid.SetBinding(DataGrid.FontStyleProperty, New Binding() With {.Path = New PropertyPath("FontStyleBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        DataGrid.SetBinding(DataGrid.FontWeightProperty, New Binding() With {.Path = New PropertyPath("FontWeightBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})

        Dim c = DataGrid.Columns

        ' Items are assigned at ApplicationIdle priority, so the grid is returned empty and rows
        ' appear only after pending layout and input work has run. Columns come from the
        ' properties of the sample items, and the same sample data feeds the pie preview.
        ' DispatcherHelper.UIDispatcher must already be set, or this call throws a
        ' NullReferenceException.
        DispatcherHelper.UIDispatcher.InvokeAsync(
       Sub()
           DataGrid.ItemsSource = SampleData.GetChartSampleData()
       End Sub, Threading.DispatcherPriority.ApplicationIdle)

        Return DataGrid
    End Function

End Class
End Namespace
