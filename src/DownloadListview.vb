''' <summary>
''' ListView that turns on double buffering when constructed, reducing redraw flicker.
''' </summary>
Public Class DownloadListview
    Inherits System.Windows.Forms.ListView

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class
