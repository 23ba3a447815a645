' Wraps a BindSetting so that the property grid edits only its default value, picked from a combo
' box whose items come from CameraDeviceItemsSource. The value is kept in the model as text and
' converted back to T on each read. Every change is first recorded with the undo service, then
' written, then reported to the owner and to bindings. The base type's column and condition
' members are hidden from the grid and throw if read through this type.
Namespace ViewModels
    ''' <summary>
    ''' 文字列型モニカの値用バインド設定ViewModel
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class MonikerStringValueBindSettingViewModel(Of T)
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
        <System.ComponentModel.Editor(GetType(Xceed.Wpf.Toolkit.PropertyGrid.Editors.ComboBoxEditor), GetType(Xceed.Wpf.Toolkit.PropertyGrid.Editors.ComboBoxEditor))>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.ItemsSource(GetType(CameraDeviceItemsSource))>
        Public Overloads Property DefaultValue As T
            Get
                ' TConverter turns the stored text into T on every read; nothing is cached, so an
                ' undo or a direct model write shows up on the next read.
                Return TConverter.ChangeType(Of T)(Me.BindSetting.DefaultValue)
            End Get
            Set(value As T)
                ' The old text is read here, before the assignment below, so the undo record holds
                ' the value being replaced; writing first would record the new value as both old
                ' and new.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                    Me.BindSetting,
                    NameOf(Me.BindSetting.DefaultValue),
                    Me.BindSetting.DefaultValue,
                    value.ToString,
                    Sub()
                        MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
                    End Sub), False)
                Me.BindSetting.DefaultValue = value.ToString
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
                ' Overloads with a matching signature hides the base member only for callers typed
                ' as this class; a caller holding the base type still reaches the base
                ' implementation.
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
