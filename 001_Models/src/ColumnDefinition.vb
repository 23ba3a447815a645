Imports System.ComponentModel.DataAnnotations

''' <summary>
''' One column of a resource.
''' </summary>
Public Class ColumnDefinition
    Inherits EntityBase

    <MaxLength>
    Public Property SampleData As String
    Public Property Key As Boolean
    Public Property ColumnName As String
End Class
