' Column-mapping dialog, styled from the BlankWindow resource, whose window system menu is removed
' once its native handle exists.
Imports System.Runtime.InteropServices
Imports System.Windows.Interop

Public Class ColumnMappingWindow

    Public Sub New()
        InitializeComponent()
        SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

    <DllImport("user32.dll")> Private Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll")> Private Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function

    Private Const GWL_STYLE As Integer = -16
    Private Const WS_SYSMENU As Integer = &H80000

    ''' <summary>
    ''' OnSourceInitialized is the first point where the window handle exists. Clearing WS_SYSMENU
    ''' from GWL_STYLE removes the system menu and the caption buttons that depend on it, including
    ''' close.
    ''' </summary>
    protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)

        Dim hwnd As IntPtr = New WindowInteropHelper(Me).Handle
        Dim currentStyle As Integer = GetWindowLong(hwnd, GWL_STYLE)
        currentStyle = currentStyle And (Not (WS_SYSMENU))
        SetWindowLong(hwnd, GWL_STYLE, currentStyle)
    End Sub

End Class
