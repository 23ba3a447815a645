' Contents for a sound part that builds no visual element and exposes no bind settings:
' CreateFrameworkElement returns Nothing, and BindSettings is an empty list made on first read.
Imports System.ComponentModel
Imports System.Windows
Imports GARMETRO.ViewModels
Imports Models
Imports Newtonsoft.Json

Public Class SoundViewContentsViewModel
    Inherits GARMETRO.ViewModels.ViewContentsViewModelBase


    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

    Private _BindSettings As List(Of IBindSettingViewModel)

    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            ' The same list instance is returned on every later read, so items callers add to it
            ' are kept.
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
            End If
            Return _BindSettings
        End Get
    End Property

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Return Nothing
    End Function

End Class
