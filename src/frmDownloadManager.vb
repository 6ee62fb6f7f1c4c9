Imports Zenvitor.CommUtilities

''' <summary>
''' The download list. One window serves the whole program: Instance makes it on first use, and
''' again after it was disposed. Closing it only hides it, and the downloads go on.
''' </summary>
Public Class frmDownloadManager

    ''' <summary>
    ''' The main window, which owns the download list.
    ''' </summary>
    Public Shared Property ParentContainer As Form = Nothing

    Private Shared m_instance As frmDownloadManager = Nothing
    Public Shared ReadOnly Property Instance As frmDownloadManager
        Get
            If m_instance Is Nothing OrElse m_instance.IsDisposed Then
                m_instance = New frmDownloadManager()
            End If
            Return m_instance
        End Get
    End Property

    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Owner = ParentContainer
        ' The rows are written once more when the program ends with its main window.
        If ParentContainer IsNot Nothing Then AddHandler ParentContainer.FormClosed, Sub() SaveTasks()
        Icon = My.Resources.icon
        Font = SystemFonts.DefaultFont

        ' In DownloadStatus order, as DownloadListviewItem uses the status's number as the index.
        imgStatus.Images.AddRange({My.Resources.downloading, My.Resources.download_tip, My.Resources.completed, My.Resources.failed})

        Text = Lang.GetComm("title")
        btnStart.Text = Lang.GetComm("start")
        btnPause.Text = Lang.GetComm("pause")
        btnRemove.Text = Lang.GetComm("remove")
        btnOpenFolder.Text = Lang.GetComm("open_folder")
        colTitle.Text = Lang.GetComm("download_listheader_filename")
        colSize.Text = Lang.GetComm("download_listheader_size")
        colProgress.Text = Lang.GetComm("download_listheader_progress")
    End Sub

    ''' <summary>
    ''' The rows marshal their changes through the list's window, so they are read back once the
    ''' window is made.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Try
            If IO.File.Exists(Config.TasksFile) Then
                For Each task In Utils.ParseJson(IO.File.ReadAllText(Config.TasksFile))
                    lvDownload.Items.Add(New DownloadListviewItem(lvDownload, task))
                Next
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Public Sub AddDownload(url As String, id As String, title As String)
        Dim item = New DownloadListviewItem(lvDownload, url, id, title)
        lvDownload.Items.Add(item)
        item.StartDownload()
        SaveTasks()
    End Sub

    Private Sub SaveTasks()
        Try
            Dim tasks = lvDownload.Items.Cast(Of DownloadListviewItem).Select(Function(item) item.ToObject())
            Utils.CreateDirectory(Config.UserAppDataDir)
            IO.File.WriteAllText(Config.TasksFile, Utils.SerializeObjectToJsonString(tasks))
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Private ReadOnly Property SelectedRows As List(Of DownloadListviewItem)
        Get
            Return lvDownload.SelectedItems.Cast(Of DownloadListviewItem).ToList()
        End Get
    End Property

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        For Each item In SelectedRows
            If item.Status <> DownloadStatus.Downloading AndAlso item.Status <> DownloadStatus.Completed Then
                item.StartDownload()
            End If
        Next
    End Sub

    Private Sub btnPause_Click(sender As Object, e As EventArgs) Handles btnPause.Click
        For Each item In SelectedRows
            If item.Status = DownloadStatus.Downloading Then
                item.StopDownload()
            End If
        Next
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        For Each item In SelectedRows
            item.StopDownload()
            lvDownload.Items.Remove(item)
        Next
        SaveTasks()
    End Sub

    Private Sub btnOpenFolder_Click(sender As Object, e As EventArgs) Handles btnOpenFolder.Click
        Utils.OpenFile(Config.OutputFolder)
    End Sub
End Class
