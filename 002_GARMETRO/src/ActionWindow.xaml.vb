' Keeps Alt+F4 from closing the window by hooking its Win32 message processing once the window has
' loaded. Alt+F4 arrives as a system key-down for F4, and the hook marks it handled so default
' processing never sees it.
Imports System.Windows
Imports System.Windows.Interop

Public Class ActionWindow

    Private Const WM_SYSKEYDOWN As Integer = &H104 'メニューがアクティブでない場合のAltキー
    Private Const VK_F4 As Integer = &H73  'F4キー

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The window handle exists by the time Loaded fires, so the hook is added here rather than
    ''' in the constructor.
    ''' </summary>
    Private Sub ActionWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim hwndSrc As HwndSource = DirectCast(HwndSource.FromHwnd(New WindowInteropHelper(Me).Handle), HwndSource)
        hwndSrc.AddHook(AddressOf WndProc)
    End Sub

    Private Shared Function WndProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        If msg = WM_SYSKEYDOWN AndAlso wParam.ToInt32() = VK_F4 Then
            handled = True
        End If

        Return IntPtr.Zero
    End Function


End Class
