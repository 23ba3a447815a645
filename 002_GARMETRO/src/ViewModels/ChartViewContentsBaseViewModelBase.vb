' Exposes the chart settings of a ViewContents model as bind-setting view models that derived
' chart view models reuse. Each property wraps the matching BindSetting held by ViewContents,
' passing a resource string as the bind name and the PropertyChangeAction inherited from the base
' class. Edits made through any wrapper therefore write into the same model and notify the same
' owner. The wrapper type decides what can be edited: ValueBindSettingViewModel edits only a
' default value, ColmunBindSettingViewModel edits only a source column, and the plain
' BindSettingViewModel keeps the base type's own members. Derived classes collect these cached
' instances into their BindSettings list.
Imports System.Windows

Namespace ViewModels
    ''' <summary>
    ''' Concrete chart view models such as the line chart derive from this class, override
    ''' BindSettings and CreateFrameworkElement, and reuse the cached properties below.
    ''' </summary>
    Public MustInherit Class ChartViewContentsBaseViewModelBase
        Inherits ViewContentsViewModelBase

        ''' <summary>
        ''' Both arguments go to the base class; no wrapper is created here, and each one is built
        ''' the first time its property is read.
        ''' </summary>
        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As System.Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        ''' <summary>
        ''' Stays Nothing until FontSizeBindSetting is first read. Every property in this class uses
        ''' the same pattern, so each wrapper is created at most once per view model. Later reads
        ''' return that same instance, which keeps grid bindings and BindSettings entries pointing
        ''' at one object.
        ''' </summary>
        Private _FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
        Public ReadOnly Property FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
            Get
                ' ViewContents is read here, on first access, not in the constructor, so its
                ' FontSizeBindSetting model must exist by the time the property grid or
                ' BindSettings first asks for it.
                If IsNothing(_FontSizeBindSetting) Then
                    _FontSizeBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.FontSize,
                                                                                    Me.ViewContents.FontSizeBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _FontSizeBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Separate from FontSizeBindSetting, so the legend text size can be set apart from the
        ''' chart's main font size.
        ''' </summary>
        Private _LegendFontSizeBindSetting As ValueBindSettingViewModel(Of Double)
        Public ReadOnly Property LegendFontSizeBindSetting As ValueBindSettingViewModel(Of Double)
            Get
                If IsNothing(_LegendFontSizeBindSetting) Then
                    _LegendFontSizeBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.LegendFontSize,
                                                                                    Me.ViewContents.LegendFontSizeBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _LegendFontSizeBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Tooltip text size, kept as its own default-value setting in the same way as the legend
        ''' size.
        ''' </summary>
        Private _TooltipFontSizeBindSetting As ValueBindSettingViewModel(Of Double)
        Public ReadOnly Property TooltipFontSizeBindSetting As ValueBindSettingViewModel(Of Double)
            Get
                If IsNothing(_TooltipFontSizeBindSetting) Then
                    _TooltipFontSizeBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.TooltipFontSize,
                                                                                    Me.ViewContents.TooltipFontSizeBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _TooltipFontSizeBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Uses the plain BindSettingViewModel, so this class hides none of its members. The line
        ''' chart binds Chart.Foreground one-way to this setting's DefaultValue through a
        ''' ColorToBrushConverter.
        ''' </summary>
        Private _ForegroundBindSetting As BindSettingViewModel(Of Media.Color)
        Public ReadOnly Property ForegroundBindSetting As BindSettingViewModel(Of Media.Color)
            Get
                If IsNothing(_ForegroundBindSetting) Then
                    _ForegroundBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.FontColor,
                                                                                 Me.ViewContents.ForegroundBindSetting,
                                                                                 MyBase.PropertyChangeAction, Nothing)
                End If
                Return _ForegroundBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Column-only wrapper: the designer picks the data column for the X values. Reading
        ''' DefaultValue through this type throws.
        ''' </summary>
        Private _IndependentValuePathBindSetting As ColmunBindSettingViewModel(Of String)
        Public ReadOnly Property IndependentValuePathBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                If IsNothing(_IndependentValuePathBindSetting) Then
                    _IndependentValuePathBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.X, Me.ViewContents.IndependentValuePathBindSetting, MyBase.PropertyChangeAction)
                End If
                Return _IndependentValuePathBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Column-only wrapper for the Y values. It mirrors IndependentValuePathBindSetting but
        ''' wraps ViewContents.DependentValuePathBindSetting.
        ''' </summary>
        Private _DependentValuePathBindSetting As ColmunBindSettingViewModel(Of String)
        Public ReadOnly Property DependentValuePathBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                If IsNothing(_DependentValuePathBindSetting) Then
                    _DependentValuePathBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.Y, Me.ViewContents.DependentValuePathBindSetting, MyBase.PropertyChangeAction)
                End If
                Return _DependentValuePathBindSetting
            End Get
        End Property

        ''' <summary>
        ''' The line chart reads this colour's DefaultValue when it builds its data-point brushes,
        ''' and Series1ColorBrush reads it each time that property is read.
        ''' </summary>
        Private _ChartSeriesColorBindSetting As BindSettingViewModel(Of Media.Color)
        Public ReadOnly Property ChartSeriesColorBindSetting As BindSettingViewModel(Of Media.Color)
            Get
                If IsNothing(_ChartSeriesColorBindSetting) Then
                    _ChartSeriesColorBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.Series1Color, Me.ViewContents.ChartSeriesColorBindSetting, MyBase.PropertyChangeAction, Nothing)
                End If
                Return _ChartSeriesColorBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Sort takes a column, while OrderBindSetting below is a separate Boolean default value.
        ''' The line chart lists the two one after the other.
        ''' </summary>
        Private _SortBindSetting As ColmunBindSettingViewModel(Of String)
        Public ReadOnly Property SortBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                If IsNothing(_SortBindSetting) Then
                    _SortBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.Sort, Me.ViewContents.SortBindSetting, MyBase.PropertyChangeAction)
                End If
                Return _SortBindSetting
            End Get
        End Property

        ''' <summary>
        ''' A Boolean default value only; ValueBindSettingViewModel stores it as the text from
        ''' ToString and converts it back on read.
        ''' </summary>
        Private _OrderBindSetting As ValueBindSettingViewModel(Of Boolean)
        Public ReadOnly Property OrderBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_OrderBindSetting) Then
                    _OrderBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.Order, Me.ViewContents.OrderBindSetting, MyBase.PropertyChangeAction)
                End If
                Return _OrderBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Nullable Double, so the default may hold no number at all. The line chart binds
        ''' LinearAxis.Maximum one-way to the path MaximumBindSetting.DefaultValue.
        ''' </summary>
        Private _MaximumBindSetting As BindSettingViewModel(Of Double?)
        Public ReadOnly Property MaximumBindSetting As BindSettingViewModel(Of Double?)
            Get
                If IsNothing(_MaximumBindSetting) Then
                    _MaximumBindSetting = New BindSettingViewModel(Of Double?)(My.Resources.Resources.ChartMaximum,
                                                                                 Me.ViewContents.MaximumBindSetting,
                                                                                 MyBase.PropertyChangeAction, Nothing)
                End If
                Return _MaximumBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Lower limit of the value axis; the line chart binds LinearAxis.Minimum one-way to the
        ''' path MinimumBindSetting.DefaultValue.
        ''' </summary>
        Private _MinimumBindSetting As BindSettingViewModel(Of Double?)
        Public ReadOnly Property MinimumBindSetting As BindSettingViewModel(Of Double?)
            Get
                If IsNothing(_MinimumBindSetting) Then
                    _MinimumBindSetting = New BindSettingViewModel(Of Double?)(My.Resources.Resources.ChartMinimum, Me.ViewContents.MinimumBindSetting, MyBase.PropertyChangeAction, Nothing)
                End If
                Return _MinimumBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Boolean default-value setting for automatic skipping of tick labels; the line chart
        ''' includes it in its BindSettings list.
        ''' </summary>
        Private _IsTickLabelAutoSkipBindSetting As ValueBindSettingViewModel(Of Boolean)
        Public ReadOnly Property IsTickLabelAutoSkipBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_IsTickLabelAutoSkipBindSetting) Then
                    _IsTickLabelAutoSkipBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsTickLabelAutoSkip,
                                                                                    Me.ViewContents.IsTickLabelAutoSkipBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _IsTickLabelAutoSkipBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Created on demand like the others, but the line chart's BindSettings list does not
        ''' include this wrapper.
        ''' </summary>
        Private _IsVisibleValueLabelBindSetting As ValueBindSettingViewModel(Of Boolean)
        Public ReadOnly Property IsVisibleValueLabelBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_IsVisibleValueLabelBindSetting) Then
                    _IsVisibleValueLabelBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsVisibleValueLabel,
                                                                                    Me.ViewContents.IsVisibleValueLabelBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _IsVisibleValueLabelBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Boolean default-value setting; the line chart lists it next to
        ''' IsDisplayChartLegendBindSetting.
        ''' </summary>
        Private _IsVisibleValueAxisLabelTicksBindSetting As ValueBindSettingViewModel(Of Boolean)
        Public ReadOnly Property IsVisibleValueAxisLabelTicksBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_IsVisibleValueAxisLabelTicksBindSetting) Then
                    _IsVisibleValueAxisLabelTicksBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsVisibleValueAxisLabelTicks,
                                                                                    Me.ViewContents.IsVisibleValueAxisLabelTicksBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _IsVisibleValueAxisLabelTicksBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Boolean default value for showing the legend; it wraps
        ''' ViewContents.IsDisplayChartLegendBindSetting.
        ''' </summary>
        Private _IsDisplayChartLegendBindSetting As ValueBindSettingViewModel(Of Boolean)
        Public ReadOnly Property IsDisplayChartLegendBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_IsDisplayChartLegendBindSetting) Then
                    _IsDisplayChartLegendBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsDisplayLegend,
                                                                                    Me.ViewContents.IsDisplayChartLegendBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _IsDisplayChartLegendBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Unlike the foreground and series 1 colours, this colour uses ValueBindSettingViewModel,
        ''' so only its default colour can be edited here.
        ''' </summary>
        Private _GridLineColorBindSettingModel As ValueBindSettingViewModel(Of Media.Color)
        Public ReadOnly Property GridLineColorBindSettingModel As ValueBindSettingViewModel(Of Media.Color)
            Get
                If IsNothing(_GridLineColorBindSettingModel) Then
                    _GridLineColorBindSettingModel = New ValueBindSettingViewModel(Of Media.Color)(My.Resources.Resources.GridLineColor,
                                                                                                   ViewContents.GridLineColorBindSetting,
                                                                                                   MyBase.PropertyChangeAction)
                End If
                Return _GridLineColorBindSettingModel
            End Get
        End Property
    End Class
End Namespace
