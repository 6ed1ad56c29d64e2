''' <summary>
''' One system-wide key combination, registered through user32 RegisterHotKey for a hidden window
''' of its own. Pressed is raised when WM_HOTKEY arrives for it; Dispose unregisters it.
''' </summary>
Public Class HotKey
    Inherits NativeWindow
    Implements IDisposable

    Public Const MOD_CONTROL As Integer = &H2
    Private Const WM_HOTKEY As Integer = &H312
    Private Shared iLastId As Integer = 0
    Private iId As Integer

    Public Event Pressed As EventHandler

    Private Declare Function RegisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Boolean
    Private Declare Function UnregisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer) As Boolean

    Public Sub New(ByVal iModifiers As Integer, ByVal key As Keys)
        CreateHandle(New CreateParams With {.Caption = ""})
        iLastId = iLastId + 1
        iId = iLastId
        RegisterHotKey(Handle, iId, iModifiers, key)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_HOTKEY AndAlso m.WParam.ToInt32() = iId Then
            RaiseEvent Pressed(Me, EventArgs.Empty)
        End If
        MyBase.WndProc(m)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        UnregisterHotKey(Handle, iId)
        DestroyHandle()
    End Sub
End Class
