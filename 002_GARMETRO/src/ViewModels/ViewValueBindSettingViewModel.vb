' Specializes the bind-setting view model for settings that take only a fixed default value, with
' no bound column and no conditions. The default is picked from a combo box filled by
' ViewItemsSource, stored as a string in the BindSetting and converted back to T on each read. The
' column and condition members are hidden from the grid and throw InvalidOperationException if
' read through this class.
Imports GARMETRO.Models
Imports GARMETRO.Services
Imports GARMETRO.Attribute
Imports System.ComponentModel
Imports Livet
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    ''' <summary>
    ''' バインド項目 + バインドデータ項目はないバインド設定 ViewModel
    ''' </summary>
    ''' <typeparam name="T">バインド対象型</typeparam>
    Public Class ViewValueBindSettingViewModel(Of T)
        Inherits BindSettingViewModel(Of T)

        ''' <summary>
        ''' バインド設定 ViewModel 初期化処理
        ''' </summary>
        ''' <param name="bindName">使用するバインド名</param>
        ''' <param name="bindSetting">バインド設定</param>
        ''' <param name="propertyChangeAction">プロパティ変化アクション</param>
        Public Sub New(bindName As String, bindSetting As BindSetting, propertyChangeAction As Action)
            MyBase.New(bindName, bindSetting, propertyChangeAction)
        End Sub
#Region "Binding Property"

        ''' <summary>
        ''' Overloads shadows the base DefaultValue by name, so code typed as
        ''' BindSettingViewModel(Of T) still uses the base member rather than this one.
        ''' </summary>
        <LocalizedDisplayName("DefaultValue")>
        <PropertyOrder(1)>
        <Editor(GetType(PropertyGrid.Editors.ComboBoxEditor), GetType(PropertyGrid.Editors.ComboBoxEditor))>
        <PropertyGrid.Attributes.ItemsSource(GetType(ViewItemsSource))>
        Public Overloads Property DefaultValue As T
            Get
                Return TConverter.ChangeType(Of T)(BindSetting.DefaultValue)
            End Get
            Set(value As T)
                ' The old string is captured into the undo operation before the assignment below
                ' overwrites it.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(BindSetting,
                                                           NameOf(BindSetting.DefaultValue),
                                                           BindSetting.DefaultValue,
                                                           value.ToString(),
                                                           Sub() RaisePropertyChanged(NameOf(DefaultValue))), False)
                ' value.ToString() is what gets stored, so T must convert back from that string
                ' through TConverter for a read to return the value that was set.
                BindSetting.DefaultValue = value.ToString()
                PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(DefaultValue))
            End Set
        End Property

        ''' <summary>
        ''' 非対応項目
        ''' </summary>
        <Browsable(False)>
        Public Overloads ReadOnly Property BindColmun As ColumnDefinition
            Get
                'バインドカラムを設定不可
                Throw New InvalidOperationException()
            End Get
        End Property

        ''' <summary>
        ''' 非対応項目
        ''' </summary>
        <Browsable(False)>
        Public Overloads ReadOnly Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
            Get
                'バインド条件を設定不可
                Throw New InvalidOperationException()
            End Get
        End Property
#End Region

    End Class
End Namespace
