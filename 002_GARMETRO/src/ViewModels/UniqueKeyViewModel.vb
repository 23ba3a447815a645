' Presents one UniqueKey model to the property grid: a display name built from its column, an
' editable value and default value, and a read-only IsParameter flag taken from the model. Both
' setters record an undo operation before writing, call the owner's PropertyChangeAction, then
' raise PropertyChanged. Changing Value may also clear DefaultValue, depending on whether the
' model then counts as a parameter.
Namespace ViewModels

    ''' <summary>
    ''' 一意キーViewModel
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UniqueKeyViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Supplied by the owner and called after every model write below without a Nothing check,
        ''' so the owner must pass a delegate.
        ''' </summary>
        Protected Property PropertyChangeAction As System.Action

        Public Sub New(uniqueKey As Models.UniqueKey,
                       propertyChangeAction As System.Action)
            Me._UniqueKey = uniqueKey
            Me.PropertyChangeAction = propertyChangeAction
        End Sub

        Private ReadOnly _UniqueKey As Models.UniqueKey
        ''' <summary>
        ''' 一意キーモデル
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property UniqueKey As Models.UniqueKey
            Get
                Return Me._UniqueKey
            End Get
        End Property

        ''' <summary>
        ''' 一意キー名
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Name As String
            Get
                ' ColumnName "Code" with SampleData "A01" gives "Code(A01)"; a blank or
                ' whitespace-only column name is returned as it is, with no sample appended.
                Dim displayName As String = Me.UniqueKey.ColumnDefinition.ColumnName
                If Not String.IsNullOrWhiteSpace(Me.UniqueKey.ColumnDefinition.ColumnName) Then
                    displayName &= "(" & Me.UniqueKey.ColumnDefinition.SampleData & ")"
                End If
                Return displayName
            End Get
        End Property

        ''' <summary>
        ''' 一意キーの値
        ''' <see>IsParameter</see>は本項目を使用して判定する
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Value As String
            Get
                Return Me.UniqueKey.Value
            End Get
            Set(value As String)
                ' The operation is created before the write so that it captures the previous
                ' Value.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                    Me.UniqueKey,
                    NameOf(Me.UniqueKey.Value),
                    Me.UniqueKey.Value,
                    value,
                    Sub()
                        MyBase.RaisePropertyChanged(NameOf(Me.Value))
                    End Sub), False)
                ' This write must come before the default-value step below, because IsParameter
                ' reads the model and must see the new Value. If IsParameter then reports false,
                ' DefaultValue becomes an empty string; otherwise it stays unchanged.
                Me.UniqueKey.Value = value

                'パラメータの切り替え時にデフォルト値のクリア or 復元
                Me.UniqueKey.DefaultValue =
                    If(Me.IsParameter,
                       Me.UniqueKey.DefaultValue,
                       String.Empty)

                Me.PropertyChangeAction.Invoke()

                ' IsParameter is raised too, because it comes from the model and can change
                ' together with Value.
                MyBase.RaisePropertyChanged(NameOf(Me.Value))
                MyBase.RaisePropertyChanged(NameOf(Me.IsParameter))
            End Set
        End Property

        ''' <summary>
        ''' 一意キーのデフォルト値
        ''' <see>IsParameter</see>は本項目を使用して判定する
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DefaultValue As String
            Get
                Return Me.UniqueKey.DefaultValue
            End Get
            Set(value As String)
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                    Me.UniqueKey,
                    NameOf(Me.UniqueKey.DefaultValue),
                    Me.UniqueKey.DefaultValue,
                    value,
                    Sub()
                        MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
                    End Sub), False)
                Me.UniqueKey.DefaultValue = value
                Me.PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged(NameOf(Me.DefaultValue))
            End Set
        End Property

        ''' <summary>
        ''' パラメータかを判定する
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsParameter As Boolean
            Get
                ' Reads the model each time, since this class keeps no copy of the flag.
                Return Me.UniqueKey.IsParameter
            End Get
        End Property

    End Class
End Namespace
