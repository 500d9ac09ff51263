' Declares the Windows API entry points and message constants used to find, inspect, move and
' message native windows. Every function comes from user32, except Sleep, which comes from
' kernel32. Window handles are passed and returned as 32-bit Integer, and 0 means no window.
' Declare marshals strings as ANSI by default, which matches the A entry points named here. The
' constants are grouped by the call that takes them: GetWindow commands, window and control
' messages, the SetWindowPos insert-after handles, and the SetWindowPos flags.
Partial Friend Class PrideTor

    ''' <summary>
    ''' The Windows API declarations the Window methods call (user32 and kernel32).
    ''' </summary>
    Friend Partial Class Window

        ''' <summary>
        ''' These are the wCmd values for GetWindow. GW_CHILD gives the first child window, and
        ''' GW_HWNDNEXT then walks through its siblings until GetWindow returns 0.
        ''' </summary>
        Private Const GW_HWNDFIRST As Integer = 0
        Private Const GW_HWNDLAST As Integer = 1
        Private Const GW_HWNDNEXT As Integer = 2
        Private Const GW_HWNDPREV As Integer = 3
        Private Const GW_OWNER As Integer = 4
        Private Const GW_CHILD As Integer = 5
        ''' <summary>
        ''' Passed as nIndex to SetWindowLongEx, this changes the owner of a top-level window, not
        ''' its parent.
        ''' </summary>
        Private Const GWL_HWNDPARENT As Integer = -8

        Private Const WM_SETTEXT As Integer = &HC
        Private Const WM_GETTEXT As Integer = &HD
        Private Const WM_GETTEXTLENGTH As Integer = &HE
        ''' <summary>
        ''' wParam 0 stops a window from repainting, and wParam 1 turns repainting back on.
        ''' </summary>
        Private Const WM_SETREDRAW As Integer = &HB
        Private Const WM_WININICHANGE As Integer = &H1A
        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_KEYUP As Integer = &H101
        ''' <summary>
        ''' With wParam and lParam both 0, EM_GETSEL returns the selection start in the low word and
        ''' the selection end in the high word.
        ''' </summary>
        Private Const EM_GETSEL As Integer = &HB0
        Private Const EM_SETSEL As Integer = &HB1
        Private Const EM_REPLACESEL As Integer = &HC2
        ''' <summary>
        ''' Returns the index of the list-box item that has the focus rectangle, or -1 if there is
        ''' none.
        ''' </summary>
        Private Const LB_GETCARETINDEX As Integer = &H19F

        Private Const HWND_TOP As Integer = 0
        ''' <summary>
        ''' These are hWndInsertAfter values for SetWindowPos. TOPMOST keeps the window above all
        ''' non-topmost windows until NOTOPMOST is applied.
        ''' </summary>
        Private Const HWND_TOPMOST As Integer = -1
        Private Const HWND_NOTOPMOST As Integer = -2
        ''' <summary>
        ''' As a target handle, this makes PostMessage or SendMessage deliver to every top-level
        ''' window.
        ''' </summary>
        Private Const HWND_BROADCAST As Integer = &HFFFF

        <Flags()> Private Enum SWPFlag
            ''' <summary>
            ''' The flags combine with Or. With SWP_NOSIZE and SWP_NOMOVE set, SetWindowPos ignores
            ''' x, y, cx and cy and only changes the z-order or visibility.
            ''' </summary>
            SWP_NOSIZE = &H1
            SWP_NOMOVE = &H2
            SWP_NOACTIVATE = &H10
            SWP_SHOWWINDOW = &H40
            SWP_HIDEWINDOW = &H80
        End Enum

        Private Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer
        Private Declare Function _FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
        Private Declare Function FlashWindowA Lib "user32" Alias "FlashWindow" (ByVal hWnd As Integer, ByVal bInvert As Boolean) As Integer
        ''' <summary>
        ''' The API writes the class name into lpClassName. The string passed in must already hold
        ''' at least nMaxCount characters, and the return value is the number of characters written.
        ''' </summary>
        Private Declare Function GetClassNameA Lib "user32" (ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
        Private Declare Function GetCursorPosA Lib "user32" Alias "GetCursorPos" (ByRef lpPoint As POINTAPI) As Integer
        Private Declare Function GetDesktopWindowA Lib "user32" Alias "GetDesktopWindow" () As Integer
        Private Declare Function GetFocusA Lib "user32" Alias "GetFocus" () As Integer
        Private Declare Function GetForegroundWindowA Lib "user32" Alias "GetForegroundWindow" () As Integer
        Private Declare Function GetParentA Lib "user32" Alias "GetParent" (ByVal hWnd As Integer) As Integer
        Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
        Private Declare Function GetWindowRectA Lib "user32" Alias "GetWindowRect" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
        ''' <summary>
        ''' As with GetClassNameA, lpString must already hold at least cch characters. The return
        ''' value is the length of the text copied, and 0 means no text or a failure.
        ''' </summary>
        Private Declare Function GetWindowTextA Lib "user32" (ByVal hWnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
        Private Declare Function IsWindowA Lib "user32" Alias "IsWindow" (ByVal hWnd As Integer) As Integer
        Private Declare Function IsWindowVisibleA Lib "user32" Alias "IsWindowVisible" (ByVal hWnd As Integer) As Integer
        Private Declare Function LockWindowUpdateA Lib "user32" Alias "LockWindowUpdate" (ByVal hWnd As Integer) As Integer
        ''' <summary>
        ''' PostMessage queues the message and returns at once, while the SendMessage forms wait
        ''' until the target window has processed it.
        ''' </summary>
        Private Declare Function PostMessageByLong Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Private Declare Function SendMessageByLongA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ''' <summary>
        ''' The same entry point is declared three times so it can be called with lParam as a
        ''' number, as a string (for example WM_SETTEXT or EM_REPLACESEL), or as a ByRef string.
        ''' </summary>
        Private Declare Function SendMessageByStringA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
        Private Declare Function SendMessageByRefStringA Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As String) As Integer
        Private Declare Function SetFocusA Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
        ''' <summary>
        ''' Windows can refuse this call when the calling process is not in the foreground. In that
        ''' case the return value is 0.
        ''' </summary>
        Private Declare Function SetForegroundWindowA Lib "user32" Alias "SetForegroundWindow" (ByVal hWnd As Integer) As Integer
        Private Declare Function SetParentA Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
        Private Declare Function SetWindowLongEx Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        Private Declare Function SetWindowPosA Lib "user32" Alias "SetWindowPos" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        ''' <summary>
        ''' Sleep blocks the calling thread, so on the UI thread it freezes the window for that many
        ''' milliseconds.
        ''' </summary>
        Private Declare Sub SleepA Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    End Class
End Class
