' Sets up the editor page for visibility settings: the constructor titles it from resources and
' disables the whole page when the skin being edited is a title page, and the three inherited
' command hooks for date conditions and apply-to-all do nothing here.
Imports GARMETRO.Models
Imports System.ComponentModel
Imports Usecases

Namespace ViewModels
    ''' <summary>
    ''' ビューコンテンツエディタページViewModel
    ''' </summary>
    ''' <remarks></remarks>
    Public Class VisibilityEditorPageViewModel
        Inherits EditorPageViewModelBase

        Public Overrides ReadOnly Property EditorPageType As Libs.EditorPageType
            Get
                Return Libs.EditorPageType.Visibility
            End Get
        End Property

        Public Sub New(editorPage As Models.EditorPage)
            MyBase.New(editorPage)

            Me.DisplayName = My.Resources.Resources.Visibility

            'タイトルページならば非活性
            If DesignerContext.SkinModel.IsTitle Then
                Me.SetEnable(False)
            End If

        End Sub

        ''' <summary>
        ''' Left empty, so the date-condition command has no effect on this page.
        ''' </summary>
        Protected Overrides Sub _ExecuteConditionSetDate(bindColumn As ColumnDefinition)
            '非サポート
        End Sub
        Protected Overrides Sub _ExecuteApplyAllColumn(selfPageDefPage As PageDefinition)
            '非サポート
        End Sub
        Protected Overrides Sub _ExecuteApplyAllTitle()
            '非サポート
        End Sub
    End Class
End Namespace
