' Represents one video download as a ListView row. A row is created either fresh from a URL, id
' and title, or restored from a saved JSON object whose keys match ToObject. StartDownload fetches
' JSON from the stored URL on a background thread to find the video URL, then starts an
' asynchronous file download. Its progress and completion callbacks update Progress, Size and
' Status, whose setters change the row through the parent ListView's Invoke, so they can run from
' any thread.
Imports Zenvitor.CommUtilities

Public Class DownloadListviewItem
    Inherits System.Windows.Forms.ListViewItem

    ''' <summary>
    ''' Placeholder shown in the size and progress columns until real values arrive.
    ''' </summary>
    Public Const NA As String = "n/a"

    ''' <summary>
    ''' URL of api to get json obj such which contains download url
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_url_json As String = String.Empty

    ''' <summary>
    ''' URL of video to download
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_url_video As String = String.Empty

    Dim m_quality As String = String.Empty

    ''' <summary>
    ''' Title of video
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_title As String = String.Empty

    ''' <summary>
    ''' Id of video
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_id As String = String.Empty

    ''' <summary>
    ''' Status of task
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_status As DownloadStatus = DownloadStatus.Paused

    ''' <summary>
    ''' Each item has its own EasyHttp instance, so StopDownload cancels only this item's transfer.
    ''' </summary>
    Dim m_easyhttp As New Zenvitor.CommUtilities.EasyHttp

    Dim m_parentListview As ListView = Nothing

    ''' <summary>
    ''' Keys match those read by the JSON constructor, except filename, which that constructor does
    ''' not read back. Status is stored as the enum value, which the constructor parses as an
    ''' integer.
    ''' </summary>
    Public Function ToObject() As Object
        Return New With {
            .status = m_status,
            .id = m_id,
            .title = m_title,
            .size = m_size,
            .progress = m_progress,
            .filename = OutputFile,
            .created_at = CreatedAt,
            .url = m_url_json
        }
    End Function

    Private Sub invoke(func As Action)
        ' Control.Invoke runs the action on the thread that owns the parent ListView and waits for
        ' it to finish. The parent must already have a window handle, including during
        ' construction, because both constructors set Status.
        m_parentListview.Invoke(func)
    End Sub

    Public Property CreatedAt As Date = Now

    Public Property Status As DownloadStatus
        Get
            Return m_status
        End Get
        Set(value As DownloadStatus)
            m_status = value
            invoke(Sub()
                       ' The enum value doubles as the state image index, so the order of
                       ' DownloadStatus must match the images in the ListView's state image list.
                       Me.StateImageIndex = m_status
                   End Sub)
        End Set
    End Property

    ''' <summary>
    ''' File size, bytes
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_size As Long = 0

    Public Property Size As Long
        Get
            Return m_size
        End Get
        Set(value As Long)
            m_size = value
            ' Sub-item 2 is the size column; the text is formatted from the byte count.
            invoke(Sub() SubItems(2).Text = Utils.FormatSizeFromByte(value))
        End Set
    End Property

    Private m_progress As Integer = 0
    Public Property Progress As Integer
        Get
            Return m_progress
        End Get
        Set(value As Integer)
            m_progress = value
            ' Sub-item 3 is the progress column, e.g. 42 shows as "42%".
            invoke(Sub() SubItems(3).Text = value & "%")
        End Set
    End Property

    Public Property Log As String = String.Empty

    Public ReadOnly Property OutputFile As String = String.Empty

    Sub New(parentListview As ListView, url As String, id As String, title As String)
        m_url_json = url
        m_title = title
        m_id = id
        m_parentListview = parentListview

        CreatedAt = DateAndTime.Now

        ' The columns built here, id then title, size, progress and created time, are the order
        ' the indexed setters rely on.
        Text = id
        SubItems.Add(title)
        SubItems.Add(NA)
        SubItems.Add(NA)
        SubItems.Add(CreatedAt.ToString("yyyy-MM-dd HH:mm:ss"))

        ' Assigned through the property so the state image is set, not just the field.
        Status = DownloadStatus.Paused
    End Sub

    Sub New(parentListview As ListView, jsonObj As Object)
        Dim url As String = Utils.GetJsonValueFromKey(jsonObj, "url")

        Dim id As String = Utils.GetJsonValueFromKey(jsonObj, "id")
        Dim title As String = Utils.GetJsonValueFromKey(jsonObj, "title")
        Dim size_str As String = Utils.GetJsonValueFromKey(jsonObj, "size")
        Dim progress_str As String = Utils.GetJsonValueFromKey(jsonObj, "progress")
        Dim task_status As DownloadStatus = DownloadStatus.Paused
        Dim status_str As String = Utils.GetJsonValueFromKey(jsonObj, "status")
        Integer.TryParse(status_str, task_status)
        Dim created_at As String = Utils.GetJsonValueFromKey(jsonObj, "created_at")
        ' Passing the property here lets VB copy the parsed date back into CreatedAt.
        Date.TryParse(created_at, CreatedAt)

        m_parentListview = parentListview
        m_url_json = url
        m_title = title
        m_id = id
        Text = id

        ' Raw size and progress strings fill the columns first so that indexes 2 and 3 exist; the
        ' Size and Progress setters below then replace them with formatted text.
        SubItems.Add(title)
        SubItems.Add(size_str)
        SubItems.Add(progress_str)
        SubItems.Add(CreatedAt.ToString("yyyy-MM-dd HH:mm:ss"))

        Me.Status = task_status

        Me.Size = CLng(size_str)
        Me.Progress = CInt(progress_str)
    End Sub

    Public Sub StartDownload()
        ' Status is switched before any work starts, so the row shows Downloading at once.
        Status = DownloadStatus.Downloading

        Dim worker As New System.ComponentModel.BackgroundWorker
        AddHandler worker.DoWork,
            Sub()
                ' Runs on a worker thread; the video URL is taken from the data.url path of the
                ' response.
                Dim json_str As String = EasyHttp.Get(m_url_json).Html
                If Not String.IsNullOrEmpty(json_str) Then
                    Dim json = Utils.ParseJson(json_str)

                    m_url_video = Utils.GetJsonValueFromKey(json, {"data", "url"})
                End If
            End Sub

        AddHandler worker.RunWorkerCompleted,
            Sub()
                ' BackgroundWorker raises this on the thread that started it when that thread has
                ' a synchronization context, typically the UI thread. If no video URL was found,
                ' the item is marked Failed without downloading.
                If Not String.IsNullOrEmpty(m_url_video) Then
                    ' The name is the id, the cleaned title and the lowercased quality joined by
                    ' hyphens, with an .mp4 extension. It is written through the backing field
                    ' because OutputFile is read-only.
                    Dim file_name As String = $"{m_id}-{Utils.RemoveInvalidChars(m_title)}-{m_quality.ToLower}.mp4"
                    _OutputFile = IO.Path.Combine(Config.OutputFolder, file_name)
                    m_easyhttp.DownloadFileAsync(m_url_video, AddressOf ProgressChangedDelegate, AddressOf CompletedDelegate, True, OutputFile)
                Else
                    Status = DownloadStatus.Failed
                End If
            End Sub
        worker.RunWorkerAsync()
    End Sub

    Public Sub StopDownload()
        ' Status becomes Paused immediately; the completion callback for the cancelled transfer
        ' then sets Paused again.
        Status = DownloadStatus.Paused
        m_easyhttp.CancelDownload()
    End Sub

    Private Sub ProgressChangedDelegate(sender As Object, e As Zenvitor.CommUtilities.EasyHttp.ProgressChangedEventArgs)
        Progress = e.ProgressPercentage
        Size = e.TotalBytes
    End Sub

    Private Sub CompletedDelegate(sender As Object, e As Zenvitor.CommUtilities.EasyHttp.CompletedEventArgs)
        ' Cancellation is tested first, so a cancelled transfer ends Paused even if an error is
        ' also reported. Errors keep their message in Log.
        If e.Cancelled Then
            Status = DownloadStatus.Paused
        ElseIf Not e.Error Is Nothing Then
            Status = DownloadStatus.Failed
            Log = e.Error.Message
        Else
            Status = DownloadStatus.Completed
        End If
    End Sub

End Class
