' Wraps a BindSetting so that the property grid edits only which data column the setting reads,
' hiding its default value and conditions. The column object is stored on the model directly,
' without any text conversion.
Namespace ViewModels
    ''' <summary>
    ''' 設定カラム用バインド設定ViewModel
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class ColmunBindSettingViewModel(Of T)
        Inherits BindSettingViewModel(Of T)

        Public Sub New(bindName As String,
                       bindSetting As Models.BindSetting,
                       propertyChangeAction As System.Action)
            MyBase.New(bindName, bindSetting, propertyChangeAction, Nothing)
        End Sub

        ''' <summary>
        ''' 設定カラム
        ''' </summary>
        ''' <returns></returns>
        <Attribute.LocalizedDisplayName("SettingColumn")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrderAttribute(3)>
        Public Overloads Property BindColmun As Models.ColumnDefinition
            Get
                Return Me.BindSetting.BindColmun
            End Get
            Set(ByVal value As Models.ColumnDefinition)
                ' Unlike the default-value wrappers, this setter records no undo operation. It
                ' writes the column, notifies the owner through PropertyChangeAction, then raises
                ' PropertyChanged. Assigning Nothing stores Nothing.
                Me.BindSetting.BindColmun = value
                Me.PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged(NameOf(Me.BindColmun))
            End Set
        End Property

        ''' <summary>
        ''' デフォルト値(null非表示)
        ''' </summary>
        ''' <returns></returns>
        <System.ComponentModel.Browsable(False)>
        Public Overloads ReadOnly Property DefaultValue As T
            Get
                ' Read through this type, DefaultValue always throws, so column settings such as
                ' the chart's X and Y paths must not be asked for a default through a
                ' ColmunBindSettingViewModel reference.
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
