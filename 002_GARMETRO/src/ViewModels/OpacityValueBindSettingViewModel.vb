' Follows the same store-as-text, record-undo-then-write pattern as the other default-value
' wrappers, but the grid edits the default through OpacityDoubleUpDownEditor. Reads convert the
' model's text back to T with TConverter. Writes record an undo operation, store value.ToString,
' call the owner's PropertyChangeAction and raise PropertyChanged. BindColmun and Conditions are
' hidden from the grid and throw when read through this type.
Namespace ViewModels
    ''' <summary>
    ''' 透明度バインド設定で利用するViewModel
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class OpacityValueBindSettingViewModel(Of T)
        Inherits BindSettingViewModel(Of T)

        Public Sub New(bindName As String,
                       bindSetting As Models.BindSetting,
                       propertyChangeAction As System.Action)
            MyBase.New(bindName, bindSetting, propertyChangeAction, Nothing)
        End Sub

        ''' <summary>
        ''' デフォルト値(カスタムアトリビュートを学習済みのプロパティとして設定)
        ''' </summary>
        <Attribute.LocalizedDisplayName(NameOf(Models.BindSetting.DefaultValue))> _
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrderAttribute(1)>
        <System.ComponentModel.Editor(GetType(Editor.OpacityDoubleUpDownEditor), GetType(Editor.OpacityDoubleUpDownEditor))>
        Public Overloads Property DefaultValue As T
            Get
                Return TConverter.ChangeType(Of T)(Me.BindSetting.DefaultValue)
            End Get
            Set(value As T)
                ' Created before the write below so that it captures the previous text; the
                ' callback passed in raises PropertyChanged for DefaultValue so that bound editors
                ' re-read it.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                    Me.BindSetting,
                    NameOf(Me.BindSetting.DefaultValue),
                    Me.BindSetting.DefaultValue,
                    value.ToString,
                    Sub()
                        MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
                    End Sub), False)
                Me.BindSetting.DefaultValue = value.ToString
                ' The owner's hook runs only after the model holds the new text, so anything it
                ' recomputes sees the updated value.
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
        ''' 条件(null非表示)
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
