' Replacement for the Zenvitor.CommUtilities library (not served): HTTP requests for text and file
' downloads, on .NET's WebClient. The events of a download come on the thread that started it.
Imports System.Net

Public Class EasyHttp

    Public Delegate Sub ProgressChangedCallback(sender As Object, e As ProgressChangedEventArgs)
    Public Delegate Sub CompletedCallback(sender As Object, e As CompletedEventArgs)

    Public Class Result
        Public Property Html As String = ""
    End Class

    Public Class ProgressChangedEventArgs
        Inherits EventArgs
        Public Property ProgressPercentage As Integer
        Public Property TotalBytes As Long
    End Class

    Public Class CompletedEventArgs
        Inherits EventArgs
        Public Property Cancelled As Boolean
        Public Property [Error] As Exception
    End Class

    Private m_client As WebClient = Nothing

    ''' <summary>
    ''' The body at url as text: Html is empty when the request fails.
    ''' </summary>
    Public Shared Function [Get](url As String) As Result
        Try
            Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
                Return New Result With {.Html = client.DownloadString(url)}
            End Using
        Catch ex As Exception
            Log.Library.e(ex)
            Return New Result
        End Try
    End Function

    ''' <summary>
    ''' Downloads url into file, which is overwritten, reporting progress and then completion. Once
    ''' another download has started here, the earlier one reports nothing more.
    ''' </summary>
    Public Sub DownloadFileAsync(url As String, progress As ProgressChangedCallback, completed As CompletedCallback, overwrite As Boolean, file As String)
        m_client = New WebClient
        AddHandler m_client.DownloadProgressChanged,
            Sub(s, e)
                If s Is m_client Then progress(Me, New ProgressChangedEventArgs With {.ProgressPercentage = e.ProgressPercentage, .TotalBytes = e.TotalBytesToReceive})
            End Sub
        AddHandler m_client.DownloadFileCompleted,
            Sub(s, e)
                If s Is m_client Then completed(Me, New CompletedEventArgs With {.Cancelled = e.Cancelled, .Error = e.Error})
            End Sub
        m_client.DownloadFileAsync(New Uri(url), file)
    End Sub

    Public Sub CancelDownload()
        m_client?.CancelAsync()
    End Sub
End Class
