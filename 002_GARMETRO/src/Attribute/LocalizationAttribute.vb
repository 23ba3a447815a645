Imports System.ComponentModel
Imports System.Resources

Namespace Attribute
Public Class LocalizedCategoryAttribute
    Inherits CategoryAttribute

    Public Sub New(ByVal resourceId As String)
        Me.ResourceId = resourceId
    End Sub

    Private Property ResourceId As String

    Protected Overrides Function GetLocalizedString(value As String) As String
        ' The value handed in by CategoryAttribute is ignored; the lookup uses the stored resource
        ' key instead.
        Dim manager = New ResourceManager("GARMETRO.Resources", GetType(Resources).Assembly)
        Return manager.GetString(ResourceId)
    End Function
End Class

Public Class LocalizedDisplayNameAttribute
    Inherits DisplayNameAttribute

    Public Sub New(ByVal resourceId As String)
        Me.ResourceId = resourceId
    End Sub

    Private Property ResourceId As String

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            ' A new ResourceManager is built on every read of DisplayName.
            Dim manager = New ResourceManager("GARMETRO.Resources", GetType(Resources).Assembly)
            Return manager.GetString(ResourceId)
        End Get
    End Property

End Class
End Namespace
