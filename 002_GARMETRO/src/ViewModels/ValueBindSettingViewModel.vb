' Wraps a BindSetting so that the property grid edits only its default value with the grid's
' standard editor for T. The model keeps the value as text: writes store value.ToString after
' recording an undo operation, and reads convert it back with TConverter. Column and condition
' members are hidden and throw through this type.
Namespace ViewModels
    ''' <summary>
    ''' データ用バインド設定ViewModel
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class ValueBindSettingViewModel(Of T)
        Inherits BindSettingViewModel(Of T)

        Private _Conditions As Livet.ObservableSynchronizedCollection(Of ConditionViewModel(Of T))

        Public Sub New(bindName As String,
                       bindSetting As Models.BindSetting,
                       propertyChangeAction As System.Action)
            MyBase.New(bindName, bindSetting, propertyChangeAction, Nothing)
        End Sub

        ''' <summary>
        ''' デフォルト値
        ''' </summary>
        ''' <returns></returns>
        <Attribute.LocalizedDisplayName("DefaultValue")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrderAttribute(1)>
        Public Overloads Property DefaultValue As T
            Get
                ' For T Boolean, setting True stores the text "True" through ToString, and this
                ' getter passes that text to TConverter.ChangeType(Of Boolean) to rebuild the
                ' value.
                Return TConverter.ChangeType(Of T)(Me.BindSetting.DefaultValue)
            End Get
            Set(value As T)
                ' The current text is captured here, before the assignment, so the undo record
                ' holds the replaced value rather than the new one.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                    Me.BindSetting,
                    NameOf(Me.BindSetting.DefaultValue),
                    Me.BindSetting.DefaultValue,
                    value.ToString,
                    Sub()
                        MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
                    End Sub), False)
                Me.BindSetting.DefaultValue = value.ToString
                ' The owner's hook runs after the model write and before PropertyChanged, so the
                ' owner sees the new text first.
                Me.PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
            End Set
        End Property

        ''' <summary>
        ''' 設定カラム(null非表示)
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Browsable(False)>
        Public Overloads ReadOnly Property BindColmun As Models.ColumnDefinition
            Get
                Throw New InvalidOperationException
            End Get
        End Property

        ''' <summary>
        '''条件
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Browsable(False)>
        Public Overloads ReadOnly Property Conditions As Livet.ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
            Get
                Throw New InvalidOperationException
            End Get
        End Property

    End Class
End Namespace
