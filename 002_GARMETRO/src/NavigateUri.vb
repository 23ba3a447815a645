' A relative Uri that also carries a typed value, so the next page's view model can read it on
' arrival. ViewModelBase(Of T) checks for exactly this type in OnNavigatedTo.
Imports FirstFloor.ModernUI.Windows.Controls
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Navigation


''' <summary>
''' NavigateUri on Navigatedイベントでの受取用
''' </summary>
''' <typeparam name="T">パラメーター型</typeparam>
''' <remarks></remarks>
Public Class NavigateUri(Of T)
    Inherits Uri

    Public Sub New(uri As String, parameter As T)
        ' The path is always parsed as relative, so an absolute URI string makes this constructor
        ' throw.
        MyBase.New(uri, UriKind.Relative)
        Me.Parameter = parameter
    End Sub

    ''' <summary>
    ''' 遷移時パラメーター
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Parameter As T
End Class
