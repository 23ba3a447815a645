' A base page control that passes each Modern UI navigation callback on to its DataContext, so
' page logic lives in the view model rather than in the control. Each call casts DataContext to
' ViewModelBase, so DataContext must be Nothing or a ViewModelBase. When it is Nothing the
' callback is skipped.
Imports System.Windows.Controls
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Navigation

Public Class NavigateUserControl
    Inherits UserControl
    Implements IContent

    ''' <summary>
    ''' ハッシュ付き遷移、もしくはHistoryから遷移された時の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Sub OnFragmentNavigation(ByVal e As FragmentNavigationEventArgs) Implements IContent.OnFragmentNavigation
        If Not IsNothing(DataContext) Then
            CType(DataContext, ViewModelBase).OnFragmentNavigation(e)
        End If
    End Sub

    ''' <summary>
    ''' 遷移元ページから遷移した時の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Sub OnNavigatedFrom(ByVal e As NavigationEventArgs) Implements IContent.OnNavigatedFrom
        If Not IsNothing(DataContext) Then
            CType(DataContext, ViewModelBase).OnNavigatedFrom(e)
        End If
    End Sub

    ''' <summary>
    ''' 遷移した時の処理をDataContextに委譲する
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Sub OnNavigatedTo(ByVal e As NavigationEventArgs) Implements IContent.OnNavigatedTo
        ' ViewModelBase.OnNavigatedTo calls Initialize, so this call is what sets up a page's view
        ' model each time the page is entered.
        If Not IsNothing(DataContext) Then
            CType(DataContext, ViewModelBase).OnNavigatedTo(e)
        End If
    End Sub

    ''' <summary>
    ''' 遷移前の処理をDataContextに委譲する
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Sub OnNavigatingFrom(ByVal e As NavigatingCancelEventArgs) Implements IContent.OnNavigatingFrom
        ' Passing on the cancellable event lets the view model stop the navigation, as
        ' ViewModelBase does for help requests.
        If Not IsNothing(DataContext) Then
            CType(DataContext, ViewModelBase).OnNavigatingFrom(e)
        End If
    End Sub

    ''' <summary>
    ''' Opens the clicked element's context menu, as a right click does; the edit pages' "+"
    ''' buttons open their add menus with it.
    ''' </summary>
    Protected Sub OpenContextMenu(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim element = CType(sender, System.Windows.FrameworkElement)
        element.ContextMenu.PlacementTarget = element
        element.ContextMenu.IsOpen = True
    End Sub
End Class
