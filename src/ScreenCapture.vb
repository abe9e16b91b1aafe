' Wraps gdi32 and user32 calls through P/Invoke to measure where a window's client area sits
' inside its outer frame, and to copy that client area into a managed Image. The shared
' GetClientRect and the instance CaptureWindow compute the frame offset the same way. They take
' the window rectangle and the client rectangle, convert the client origin to screen coordinates,
' and subtract the window corner. CaptureWindow then copies pixels into a memory DC and a bitmap
' and releases every GDI handle before returning. The file-saving and desktop methods build on
' CaptureWindow.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class ScreenCapture


    Private Class GDI32

        ''' <summary>
        ''' BitBlt raster operation that copies source pixels to the destination unchanged.
        ''' </summary>
        Public Const SRCCOPY As Integer = &HCC0020

        <DllImport("gdi32.dll")> _
        Public Shared Function BitBlt(ByVal hObject As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, _
         ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hObjectSource As IntPtr, _
         ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function CreateCompatibleBitmap(ByVal hDC As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
        End Function

    End Class

    Private Class User32

        ''' <summary>
        ''' The field layout matches the Win32 POINT, so ClientToScreen can fill it by reference.
        ''' The widening conversions let it be used where a System.Drawing.Point is expected, and
        ''' the reverse.
        ''' </summary>
        Public Structure POINT

            Public X As Integer
            Public Y As Integer

            Public Sub New(ByVal xPos As Integer, ByVal yPos As Integer)
                X = xPos
                Y = yPos
            End Sub

            Public Sub New(ByVal pt As System.Drawing.Point)
                Me.New(pt.X, pt.Y)
            End Sub

            Public Shared Widening Operator CType(ByVal p As POINT) As System.Drawing.Point
                Return New System.Drawing.Point(p.X, p.Y)
            End Operator

            Public Shared Widening Operator CType(ByVal p As System.Drawing.Point) As POINT
                Return New POINT(p.X, p.Y)
            End Operator

        End Structure

        ''' <summary>
        ''' Fields are in the Win32 RECT order (left, top, right, bottom), so GetWindowRect and
        ''' GetClientRect can fill the structure by reference.
        ''' </summary>
        Public Structure RECT
            Public left As Integer
            Public top As Integer
            Public right As Integer
            Public bottom As Integer
        End Structure

        <DllImport("user32.dll")> _
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef rect As RECT) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef rect As RECT) As Boolean
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function ClientToScreen(ByVal hWnd As IntPtr, ByRef pt As POINT) As Boolean
        End Function

    End Class


    ''' <summary>
    ''' Returns the client area's offset from the outer window corner as X/Y and the client size as
    ''' Width/Height. Example: a window at left 100, top 50 with its client origin at screen
    ''' (108,81) and a 400x300 client area gives (8,31,400,300).
    ''' </summary>
    Public Shared Function GetClientRect(ByVal handle As IntPtr) As Rectangle
        Dim hWindowDC As IntPtr = User32.GetWindowDC(handle)

        Dim windowRect As New User32.RECT
        Dim clientRect As New User32.RECT

        User32.GetWindowRect(handle, windowRect)
        User32.GetClientRect(handle, clientRect)

        Dim clientOrigin As New User32.POINT
        ' The point starts at (0,0), the client's top-left corner, so afterwards it holds that
        ' corner in screen coordinates.
        User32.ClientToScreen(handle, clientOrigin) 'converts client coordinates 
        'of a specified point to screen coordinates 

        Dim clientOffset As New User32.POINT 'new x,y (origin upper corner window, but including the border)
        clientOffset.X = clientOrigin.X - windowRect.left
        clientOffset.Y = clientOrigin.Y - windowRect.top

        Dim w, h As Integer
        ' GetClientRect reports left and top as 0, so these differences are simply the client
        ' width and height.
        w = clientRect.right - clientRect.left
        h = clientRect.bottom - clientRect.top

        User32.ReleaseDC(handle, hWindowDC)

        GetClientRect = New Rectangle(clientOffset.X, clientOffset.Y, w, h)

    End Function

    'Desktop Capture

    Public Function CaptureScreen() As Image
        ' Passes the desktop window's handle, so the whole desktop goes through the same
        ' client-area path.
        Return CaptureWindow(User32.GetDesktopWindow())
    End Function

    ''' <summary>
    ''' Copies only the client area. The window DC starts at the outer corner, so the blit reads
    ''' from clientOffset to skip the frame.
    ''' </summary>
    Public Function CaptureWindow(ByVal handle As IntPtr) As Image

        ' A DC for the whole window, frame included, used as the BitBlt source and released once
        ' the copy is done.
        Dim hWindowDC As IntPtr = User32.GetWindowDC(handle)

        Dim windowRect As New User32.RECT
        Dim clientRect As New User32.RECT

        User32.GetWindowRect(handle, windowRect)
        User32.GetClientRect(handle, clientRect)


        Dim clientOrigin As New User32.POINT
        User32.ClientToScreen(handle, clientOrigin) 'converts client coordinates 
        'of a specified point to screen coordinates 


        Dim clientOffset As New User32.POINT 'x,y relative diff (.. from upper corner window, incl. the border)
        clientOffset.X = clientOrigin.X - windowRect.left
        clientOffset.Y = clientOrigin.Y - windowRect.top

        Dim w, h As Integer
        w = clientRect.right - clientRect.left
        h = clientRect.bottom - clientRect.top

        ' The memory DC and the bitmap are made compatible with the window DC so that BitBlt can
        ' copy between them. The bitmap has the client size, so only the client area fits.
        Dim hCaptureDC As IntPtr = GDI32.CreateCompatibleDC(hWindowDC)
        Dim hCaptureBitmap As IntPtr = GDI32.CreateCompatibleBitmap(hWindowDC, w, h)
        ' The bitmap is selected into the memory DC so that BitBlt writes into it. The previous
        ' object is kept so it can be restored.
        Dim hOld As IntPtr = GDI32.SelectObject(hCaptureDC, hCaptureBitmap)
        GDI32.BitBlt(hCaptureDC, 0, 0, w, h, hWindowDC, clientOffset.X, clientOffset.Y, GDI32.SRCCOPY)
        ' The original object is restored before the DC is deleted, so the bitmap is no longer
        ' selected into any DC when it is converted and freed.
        GDI32.SelectObject(hCaptureDC, hOld)
        GDI32.DeleteDC(hCaptureDC)
        User32.ReleaseDC(handle, hWindowDC)

        ' FromHbitmap builds a GDI+ copy of the bitmap, which is why the GDI bitmap can be deleted
        ' on the next line while the returned Image stays usable.
        Dim capturedImage As Image = Image.FromHbitmap(hCaptureBitmap)
        GDI32.DeleteObject(hCaptureBitmap)

        Return capturedImage
    End Function


    ''' <summary>
    ''' The captured image is disposed as soon as it is saved; format chooses the encoder used for
    ''' the file.
    ''' </summary>
    Public Sub CaptureWindowToFile(ByVal handle As IntPtr, ByVal filename As String, ByVal format As ImageFormat)
        Using capturedImage As Image = CaptureWindow(handle)
            capturedImage.Save(filename, format)
        End Using
    End Sub


    ''' <summary>
    ''' Same as CaptureWindowToFile, but for the desktop.
    ''' </summary>
    Public Sub CaptureScreenToFile(ByVal filename As String, ByVal format As ImageFormat)
        Using capturedImage As Image = CaptureScreen()
            capturedImage.Save(filename, format)
        End Using
    End Sub

End Class
