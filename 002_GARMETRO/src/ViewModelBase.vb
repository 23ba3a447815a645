' The common base for view models. It receives the navigation callbacks passed on by
' NavigateUserControl and runs Initialize when a page is entered. It also catches navigation to
' the help source and opens a help window instead of leaving the page. The generic subclass reads
' a typed parameter from a NavigateUri before initializing, so a page can receive the record
' picked on the page before it. Messenger and CompositeDisposable are shadowed only to hide them
' from designer property grids.
Imports Livet.Messaging
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Navigation
Imports GARMETRO.ViewModels

''' <summary> すべてのViewModelの基底となるクラスです。</summary>
Public MustInherit Class ViewModelBase
    Inherits Livet.ViewModel
    Implements IContent

    ''' <summary>
    '''  ビューモデルの初期化をします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Initialize()
    End Sub

    ''' <summary>
    ''' ハッシュ付き遷移、もしくはHistoryから遷移された時の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Overridable Sub OnFragmentNavigation(ByVal e As FragmentNavigationEventArgs) Implements IContent.OnFragmentNavigation
    End Sub

    ''' <summary>
    ''' 遷移元ページから遷移した時の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Overridable Sub OnNavigatedFrom(ByVal e As NavigationEventArgs) Implements IContent.OnNavigatedFrom
    End Sub

    ''' <summary>
    ''' 新しいページへ遷移した時の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Overridable Sub OnNavigatedTo(ByVal e As NavigationEventArgs) Implements IContent.OnNavigatedTo
        ' The base version initializes on every arrival whatever the source, so a view model
        ' without a parameter rebuilds its state each time its page is shown.
        Initialize()
    End Sub

    ''' <summary>
    ''' 遷移前の処理をDataContextに委譲します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Overridable Sub OnNavigatingFrom(ByVal e As NavigatingCancelEventArgs) Implements IContent.OnNavigatingFrom
        'ヘルプの遷移かどうか
        If e.Source.ToString.Equals("Helps") Then
            ' At this point e.Frame still holds the page being left. The class name of that page
            ' picks which help index setting is used. An unlisted page leaves index empty.
            Dim index As String = String.Empty
            '呼び出し元を識別　遷移元に応じてindex画面の呼び出し箇所を指定変更
            Select Case CType(e.Frame, System.Windows.Controls.ContentControl).Content.GetType.Name
                Case "Views"
                    index = My.Settings.HelpViewsIndex
                Case "ViewEdit"
                    index = My.Settings.HelpViewEditIndex
                Case "Resources"
                    index = My.Settings.HelpResourcesIndex
                Case "ResourceEdit"
                    index = My.Settings.HelpResourceEditIndex
                Case "Parts"
                    index = My.Settings.HelpPartsIndex
                Case "PartsEdit"
                    index = My.Settings.HelpPartsEditIndex
                Case "AutoViews"
                    index = My.Settings.HelpAutoViewsIndex
                Case "AutoViewEdit"
                    index = My.Settings.HelpAutoViewEditIndex
                Case "Settings"
                    index = My.Settings.HelpSettingsIndex
            End Select

            ' Help opens through a Livet transition message keyed "Help". The navigation is then
            ' cancelled, so the current page stays in the frame while help is shown apart from it.
            Dim vm = New HelpWindowViewModel(index)
            Dim message = New TransitionMessage(vm, "Help")
            Messenger.Raise(message)

            '遷移キャンセル
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Shadowed only to add Browsable(False). Reads and writes go straight to Livet's own
    ''' messenger.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Shadows Property Messenger As InteractionMessenger
        Get
            Return MyBase.Messenger
        End Get
        Set(value As InteractionMessenger)
            MyBase.Messenger = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Shadows Property CompositeDisposable As Livet.LivetCompositeDisposable
        Get
            Return MyBase.CompositeDisposable
        End Get
        Set(value As Livet.LivetCompositeDisposable)
            MyBase.CompositeDisposable = value
        End Set
    End Property
End Class


Public Class ViewModelBase(Of TParameter)
    Inherits ViewModelBase

    ''' <summary>
    ''' パラメーター
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)>
    Public Property Parameter As TParameter

    ''' <summary>
    ''' 遷移した時にパラメーターを受け取り、初期化します。
    ''' </summary>
    ''' <param name="e">ナビゲーション イベント情報</param>
    ''' <remarks></remarks>
    Public Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)
        ' The type must match exactly. A plain Uri, or a NavigateUri with another type argument,
        ' leaves Parameter as it was and skips Initialize, unlike the base version, which always
        ' initializes.
        If e.Source.[GetType]() Is GetType(NavigateUri(Of TParameter)) Then
            Parameter = DirectCast(e.Source, NavigateUri(Of TParameter)).Parameter
            Initialize()
        End If
    End Sub
End Class
