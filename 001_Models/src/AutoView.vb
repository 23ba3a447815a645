''' <summary>
''' A named list of views shown one after another.
''' </summary>
Public Class AutoView
    Inherits EntityBase

    Public Shared Function Create() As AutoView
        Return New AutoView With {.AutoViewConfigs = New List(Of AutoViewConfig)}
    End Function

    Public Property Title As String
    Public Property Memo As String
    Public Property AutoViewConfigs As List(Of AutoViewConfig)

    ''' <summary>
    ''' Appends the view last in display order.
    ''' </summary>
    Public Sub AddAutoViewConfig(view As View)
        Dim config = New AutoViewConfig With {.View = view, .IsCycleDisplay = True}
        config.DisplayOrder = If(Me.AutoViewConfigs.Any, Me.AutoViewConfigs.Max(Function(c) c.DisplayOrder), 0) + 1
        Me.AutoViewConfigs.Add(config)
    End Sub

    Public Sub RemoveAutoViewConfig(config As AutoViewConfig)
        Me.AutoViewConfigs.Remove(config)
    End Sub
End Class

''' <summary>
''' One view of an auto view, with its order, refresh cycle and parameters.
''' </summary>
Public Class AutoViewConfig
    Inherits EntityBase

    Public Property DisplayOrder As Integer
    Public Property RefreshCycle As Integer
    Public Property IsCycleDisplay As Boolean = True
    Public Property ParametersJson As String
    Public Property View As View

    ''' <summary>
    ''' Kept in the database as JSON in ParametersJson.
    ''' </summary>
    <ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Parameters As List(Of Parameter)
        Get
            If String.IsNullOrEmpty(Me.ParametersJson) Then Return New List(Of Parameter)
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Parameter))(Me.ParametersJson)
        End Get
        Set(value As List(Of Parameter))
            Me.ParametersJson = Newtonsoft.Json.JsonConvert.SerializeObject(value)
        End Set
    End Property
End Class

''' <summary>
''' Where an auto view is written as web pages.
''' </summary>
Public Class AutoOutput
    Inherits EntityBase

    Public Shared Function Create() As AutoOutput
        Return New AutoOutput With {.IsDisplayMenu = True}
    End Function

    Public Property OutputPath As String
    Public Property IsDisplayMenu As Boolean = True
    Public Property AutoView As AutoView
End Class
