Namespace Win32.API

''' <summary>
''' The user32 calls of the project. Those Windows Forms can do (capture, window region, text and
''' bounds of a window) are done through the Control behind the handle. Dialog item IDs, window
''' longs, raw messages, edit windows made by class name and the drawing lock exist only on Windows:
''' there they are stand-ins that do nothing and report it (a zero result).
''' </summary>
Public Class User

    Public Structure Rect
        Public left, top, right, bottom As Integer
    End Structure

    Public Structure PointAPI
        Public x, y As Integer
    End Structure

    Public Enum GWL
        ID = -12
    End Enum

    Private Shared Captured As Control

    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function GetDlgItem(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Integer) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function CreateWindowEx(ByVal dwExStyle As Integer, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As IntPtr, ByVal hMenu As IntPtr, ByVal hInstance As IntPtr, ByVal lpParam As IntPtr) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As GWL, ByVal dwNewLong As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Windows freezes the drawing of the window until the lock is released with a zero handle;
    ''' here drawing simply goes on.
    ''' </summary>
    Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
        Return False
    End Function

    Public Shared Function GetWindowText(ByVal hWnd As IntPtr) As String
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return ""
        Return ctl.Text
    End Function

    Public Shared Function SetWindowText(ByVal hWnd As IntPtr, ByVal lpString As String) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return False
        ctl.Text = lpString
        Return True
    End Function

    Public Shared Function DestroyWindow(ByVal hWnd As IntPtr) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return False
        ctl.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' The window's bounds in screen coordinates.
    ''' </summary>
    Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As Rect) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return False
        Dim r As Rectangle = ctl.Bounds
        If ctl.Parent IsNot Nothing Then r = ctl.Parent.RectangleToScreen(r)
        lpRect.left = r.Left
        lpRect.top = r.Top
        lpRect.right = r.Right
        lpRect.bottom = r.Bottom
        Return True
    End Function

    Public Shared Function ScreenToClient(ByVal hWnd As IntPtr, ByRef lpPoint As PointAPI) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return False
        Dim p As Point = ctl.PointToClient(New Point(lpPoint.x, lpPoint.y))
        lpPoint.x = p.X
        lpPoint.y = p.Y
        Return True
    End Function

    ''' <summary>
    ''' The window gets every mouse message until ReleaseCapture, even outside its bounds.
    ''' </summary>
    Public Shared Function SetCapture(ByVal hWnd As IntPtr) As IntPtr
        Dim previous As IntPtr = IntPtr.Zero
        If Captured IsNot Nothing AndAlso Captured.IsHandleCreated Then previous = Captured.Handle
        Captured = Control.FromHandle(hWnd)
        If Captured IsNot Nothing Then Captured.Capture = True
        Return previous
    End Function

    Public Shared Function ReleaseCapture() As Boolean
        If Captured Is Nothing Then Return False
        Captured.Capture = False
        Captured = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Gives a copy of the window's region in hRgn, which the caller frees with GDI.DeleteObject;
    ''' False when the window has no region.
    ''' </summary>
    Public Shared Function GetWindowRgn(ByVal hWnd As IntPtr, ByRef hRgn As IntPtr) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing OrElse ctl.Region Is Nothing Then Return False
        Using g As Graphics = ctl.CreateGraphics()
            hRgn = ctl.Region.GetHrgn(g)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The window shows, and takes mouse clicks, only inside the region. As on Windows, the region
    ''' handle then belongs to the window: it is freed here.
    ''' </summary>
    Public Shared Function SetWindowRgn(ByVal hWnd As IntPtr, ByVal hRgn As IntPtr, ByVal bRedraw As Boolean) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing Then Return False
        ctl.Region = Region.FromHrgn(hRgn)
        GDI.DeleteObject(hRgn)
        If bRedraw Then ctl.Invalidate()
        Return True
    End Function

End Class
End Namespace
