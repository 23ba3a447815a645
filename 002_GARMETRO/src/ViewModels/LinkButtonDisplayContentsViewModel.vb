' Backs a link-style button whose target comes from the bound data. An absolute http or https
' address is opened through GotoAnotherPageCommand. Otherwise a nonzero view id is passed to an
' UpdateViewCommand found on the element named viewmodel. SetBindData announces ViewIdValue
' changes so the button's CommandParameter binding follows new data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports Livet.Commands
Imports Models

Namespace ViewModels
    Public Class LinkButtonDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        Sub New(viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

#Region "Binding"
        Public ReadOnly Property ViewIdValue As Integer
            Get
                Return ViewContents.GetViewId(BindData)
            End Get
        End Property

        Public ReadOnly Property URLValue As String
            Get
                Return ViewContents.GetUrl(BindData)
            End Get
        End Property

#End Region

        Public Overrides Sub SetBindData(data As Dictionary(Of String, String))
            MyBase.SetBindData(data)
            ' Only ViewIdValue is announced, since it is the only value read through a binding;
            ' URLValue is read directly when the button is built and when the command runs.
            Me.RaisePropertyChanged(NameOf(ViewIdValue))
        End Sub


#Region "Command"


        Private _GotoAnotherPageCommand As ViewModelCommand
        Public ReadOnly Property GotoAnotherPageCommand() As ViewModelCommand
            Get
                If _GotoAnotherPageCommand Is Nothing Then
                    ' Created on first access and then reused; URLValue is read when the command
                    ' executes, so it uses the current data, and Process.Start hands the address
                    ' to the shell's default handler.
                    _GotoAnotherPageCommand = New ViewModelCommand(
                        Sub()
                            Dim target As Uri
                            If Uri.TryCreate(URLValue, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
                                Process.Start(target.AbsoluteUri)
                            End If
                        End Sub)
                End If
                Return _GotoAnotherPageCommand
            End Get
        End Property


#End Region

#Region "Create FrameworkElement"
        Private Property Button As Button

        ''' <summary>
        ''' FrameworkElementを新規作成し返す　WPF, WinFormクラスに依存します 
        ''' ある場合はWPFのFrameworkElementクラスの派生クラス以外は　Converterの重複復や追加をしてください
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            If IsNothing(Button) Then
                Dim linkButton = New Button
                SetBaseValue(linkButton, True)
                linkButton.BorderBrush = Brushes.Transparent
                linkButton.BorderThickness = New Thickness(0, 0, 0, 0)
                linkButton.Background = Brushes.Transparent
                linkButton.Cursor = Cursors.Hand
                linkButton.SetValue(FrameworkElement.DataContextProperty, Me)
                Dim u As Uri
                ' The mode is chosen once, when the button is built: a value such as "reports/1"
                ' parses only as relative, and an absolute ftp address fails the scheme test, so
                ' both fall through to the view id.
                If Uri.TryCreate(URLValue, UriKind.RelativeOrAbsolute, u) AndAlso u.IsAbsoluteUri AndAlso (u.Scheme = Uri.UriSchemeHttp OrElse u.Scheme = Uri.UriSchemeHttps) Then '外部リンク
                    linkButton.Command = GotoAnotherPageCommand
                ElseIf Not ViewIdValue = Nothing Then
                    ' The command is found by element name when the binding resolves, so an
                    ' element named viewmodel must be reachable from the button's name scope.
                    Dim b = New Binding("UpdateViewCommand") With {.ElementName = "viewmodel"}
                    linkButton.SetBinding(Button.CommandProperty, b)
                    linkButton.SetBinding(Button.CommandParameterProperty, New Binding With {.Path = New PropertyPath("ViewIdValue"), .Mode = BindingMode.OneWay})
                End If
                Return linkButton
            Else
                Return Button
            End If
        End Function

#End Region

    End Class
End Namespace
