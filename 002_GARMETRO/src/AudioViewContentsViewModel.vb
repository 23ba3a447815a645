' View-contents model for audio items. It hands construction to the base class, keeps a
' bind-setting list that starts empty and is created on first read, and builds no visual element.
Imports Models
Imports System.Windows
Imports GARMETRO.ViewModels

Public Class AudioViewContentsViewModel
    Inherits ViewContentsViewModelBase

    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

#Region "BindSettings 通知プロパティ"
    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
            End If
            Return _BindSettings
        End Get
    End Property

#End Region

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        ' Audio items have no visual element, so callers get Nothing here.
        Return Nothing
    End Function

End Class
