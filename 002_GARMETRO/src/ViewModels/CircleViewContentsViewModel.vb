' Builds the ellipse preview: CreateFrameworkElement binds the shape's fill, outline colour and
' outline thickness to three setting view models declared here. Each of these is created lazily
' from the matching entry in ViewContents, with PropertyChangeAction passed through. The ellipse
' uses this view model as its DataContext, so OneWay bindings redraw it as settings change.
' BindSettings lists these three plus the visibility, rotate-animation and blink-animation
' settings, and is built once on first read.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports Models

Namespace ViewModels
	''' <summary>
	''' 円形ViewModel
	''' </summary>
	Public Class CircleViewContentsViewModel
		Inherits ViewContentsViewModelBase

#Region "BindSettings"
		Private _BindSettings As List(Of IBindSettingViewModel)

		Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
			Get
				' Created on first read and cached; the six Add calls fix the order callers
				' receive.
				If IsNothing(_BindSettings) Then
					_BindSettings = New List(Of IBindSettingViewModel)
					_BindSettings.Add(FillBindSetting)
					_BindSettings.Add(StrokeBindSetting)
					_BindSettings.Add(StrokeThicknessBindSetting)
					_BindSettings.Add(VisibilityBindSetting)
					_BindSettings.Add(RotateAnimationBindSetting)
					_BindSettings.Add(BlinkAnimationBindSetting)
				End If
				Return _BindSettings
			End Get
		End Property

		''' <summary>
		''' 塗り潰し色データバインディング設定
		''' </summary>
		Private _FillBindSetting As BindSettingViewModel(Of Color)
		''' <summary>
		''' Each setting property creates its view model on first read and keeps it, so the
		''' BindSettings list and the bindings below share one instance.
		''' </summary>
		Public ReadOnly Property FillBindSetting As BindSettingViewModel(Of Color)
			Get
				If IsNothing(_FillBindSetting) Then
					_FillBindSetting = New BindSettingViewModel(Of Color)(My.Resources.Fill, ViewContents.FillBindSetting,
																	PropertyChangeAction, Nothing)
				End If
				Return _FillBindSetting
			End Get
		End Property

		''' <summary>
		''' 外枠色データバインディング設定
		''' </summary>
		Private _StrokeBindSetting As BindSettingViewModel(Of Color)
		Public ReadOnly Property StrokeBindSetting As BindSettingViewModel(Of Color)
			Get
				If IsNothing(_StrokeBindSetting) Then
					_StrokeBindSetting = New BindSettingViewModel(Of Color)(My.Resources.Stroke, ViewContents.StrokeBindSetting,
																	PropertyChangeAction, Nothing)
				End If
				Return _StrokeBindSetting
			End Get
		End Property

		''' <summary>
		''' 外枠太さバインディング設定
		''' </summary>
		Private _StrokeThicknessBindSetting As ValueBindSettingViewModel(Of Double)
		''' <summary>
		''' Thickness uses ValueBindSettingViewModel(Of Double), whose constructor here takes three
		''' arguments rather than four.
		''' </summary>
		Public ReadOnly Property StrokeThicknessBindSetting As ValueBindSettingViewModel(Of Double)
			Get
				If IsNothing(_StrokeThicknessBindSetting) Then
					_StrokeThicknessBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.StrokeThickness, ViewContents.StrokeThicknessBindSetting,
																	PropertyChangeAction)
				End If
				Return _StrokeThicknessBindSetting
			End Get
		End Property

#End Region

		Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
			MyBase.New(viewContents, propertyChangeAction)
		End Sub

		''' <summary>
		''' フレームワークエレメント作成処理
		''' </summary>
		''' <returns>フレームワークエレメント</returns>
		Public Overrides Function CreateFrameworkElement() As FrameworkElement

			'円形オブジェクトの生成
			Dim Ellipse As New Shapes.Ellipse()

			'ベース値設定
			SetBaseValue(Ellipse, True)
			' Needed for the relative paths below, such as FillBindSetting.DefaultValue, to
			' resolve against this view model.
			Ellipse.SetValue(FrameworkElement.DataContextProperty, Me)

			With Ellipse
				' Fill and stroke settings hold Color values, so ColorToBrushConverter turns them
				' into brushes; the thickness Double binds directly without a converter.
				.SetBinding(Shapes.Shape.FillProperty,
						New Binding() With {.Path = New PropertyPath("FillBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter}) '塗潰色
				.SetBinding(Shapes.Shape.StrokeProperty,
						New Binding() With {.Path = New PropertyPath("StrokeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter}) '外枠色
				.SetBinding(Shapes.Shape.StrokeThicknessProperty,
						New Binding() With {.Path = New PropertyPath("StrokeThicknessBindSetting.DefaultValue"), .Mode = BindingMode.OneWay}) '外枠太さ
			End With

			Return Ellipse
		End Function

	End Class
End Namespace
