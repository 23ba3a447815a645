' Specializes the value bind-setting view model for display formats, so the property grid edits
' the default value through a localized combo box of DisplayFormat members. The default is stored
' in the BindSetting as the member's ToString text and converted back with TConverter on each
' read.
Imports GARMETRO.Models
Imports GARMETRO.Editor
Imports GARMETRO.Services
Imports GARMETRO.Attribute
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    ''' <summary>
    ''' 表示形式パラメータで設定可能なバインド設定 ViewModel 
    ''' </summary>
    Public Class DisplayFormatBindSettingViewModel
        Inherits ValueBindSettingViewModel(Of DisplayFormat)

        ''' <summary>
        ''' バインド設定 ViewModel 初期化処理
        ''' </summary>
        ''' <param name="bindName">バインド名</param>
        ''' <param name="bindSetting">バインド設定</param>
        ''' <param name="propertyChangeAction">プロパティ変化アクション</param>
        Public Sub New(bindName As String, bindSetting As BindSetting, propertyChangeAction As Action)
            MyBase.New(bindName, bindSetting, propertyChangeAction)
        End Sub

#Region "Binding Property"
        ''' <summary>
        ''' Overloads hides the base class's DefaultValue by name. The grid and any code typed as
        ''' this class see the DisplayFormat version, while code typed as the base class still
        ''' reaches the base member.
        ''' </summary>
        <LocalizedDisplayName("DefaultValue")>
        <PropertyOrder(1)>
        <Editor(GetType(LocalizedEnumComboBoxEditor(Of DisplayFormat)), GetType(LocalizedEnumComboBoxEditor(Of DisplayFormat)))>
        Public Overloads Property DefaultValue As DisplayFormat
            Get
                Return TConverter.ChangeType(Of DisplayFormat)(BindSetting.DefaultValue)
            End Get
            Set(value As DisplayFormat)
                ' The undo operation captures the previous string before it is overwritten. Its
                ' callback raises DefaultValue, so an undo or redo refreshes the combo box.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(BindSetting,
                                                           NameOf(BindSetting.DefaultValue),
                                                           BindSetting.DefaultValue,
                                                           value.ToString(),
                                                           Sub() RaisePropertyChanged(NameOf(DefaultValue))), False)
                BindSetting.DefaultValue = value.ToString()
                PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(DefaultValue))
            End Set
        End Property
#End Region

    End Class
End Namespace
