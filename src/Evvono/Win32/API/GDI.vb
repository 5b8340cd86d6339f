Namespace Win32.API

''' <summary>
''' The gdi32 calls of the project, done through System.Drawing.
''' </summary>
Public Class GDI

    ''' <summary>
    ''' Frees a region handle given out by Region.GetHrgn or User.GetWindowRgn. A zero handle is
    ''' ignored, as gdi32 does.
    ''' </summary>
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        If hObject = IntPtr.Zero Then Return False
        Using r As New Region
            r.ReleaseHrgn(hObject)
        End Using
        Return True
    End Function

End Class
End Namespace
