' Replacement for the Zenvitor.CommUtilities library (not served): DPI and window helpers. Win32
' stands in for user32, which is not here: only the window move that the program asks for is done.
Public Class DpiHelper

    ''' <summary>
    ''' Mono has no DPI awareness to set.
    ''' </summary>
    Public Shared Sub SetDpiAware()
    End Sub

    ''' <summary>
    ''' The screen's DPI over 96.
    ''' </summary>
    Public Shared ReadOnly Property DpiScaleFactorX As Single
        Get
            Using g = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiX / 96
            End Using
        End Get
    End Property
End Class

Public Class Win32
    Public Const WM_NCLBUTTONDOWN As Integer = 161
    Public Const HTCAPTION As Integer = 2

    ''' <summary>
    ''' Nothing holds the mouse here: the move below follows the mouse without it.
    ''' </summary>
    Public Shared Function ReleaseCapture() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' For WM_NCLBUTTONDOWN with HTCAPTION, the window follows the mouse until the left button is
    ''' up, as Windows' own move does. Other messages are not handled.
    ''' </summary>
    Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As Integer
        Dim form = TryCast(Control.FromHandle(hWnd), Form)
        If msg <> WM_NCLBUTTONDOWN OrElse wParam <> HTCAPTION OrElse form Is Nothing Then Return 0
        Dim start = Cursor.Position
        Dim origin = form.Location
        While (Control.MouseButtons And MouseButtons.Left) <> 0 AndAlso Not form.IsDisposed
            form.Location = New Point(origin.X + Cursor.Position.X - start.X, origin.Y + Cursor.Position.Y - start.Y)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return 0
    End Function
End Class
