Imports CefSharp
Imports Newtonsoft.Json.Linq

''' <summary>
''' One test for each job in shared/jobs.md, through the program's own windows as it joins them.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own main window, started in
    ''' the constructor and closed in Dispose.
    ''' </summary>
    Private ReadOnly main As frmMain

    Public Sub New()
        Ui.Start()
        main = StartMain()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close(main)
    End Sub

    ''' <summary>
    ''' Calls the page bridge as page script would, with {"action":...,"data":...} inside a
    ''' single-quoted script string; data must therefore hold no single quote. The text that Enter
    ''' returns is parsed as JSON.
    ''' </summary>
    Private Function Bridge(action As String, Optional data As String = "{}") As JToken
        Return JToken.Parse(Enter(main, $"AppObject.invokeApp('{{""action"":""{action}"",""data"":{data}}}')"))
    End Function

    Private Function Manager() As frmDownloadManager
        Return Run(Function() frmDownloadManager.Instance)
    End Function

    ''' <summary>
    ''' Gives a list copy of the lvDownload rows at this moment, so callers read it again to see
    ''' rows that were added or changed since.
    ''' </summary>
    Private Function Rows() As List(Of DownloadListviewItem)
        Dim m = Manager()
        Return Run(Function() CType(m.Controls("lvDownload"), ListView).Items.Cast(Of DownloadListviewItem).ToList())
    End Function

    <Fact>
    Public Sub Job01_StartOpensBorderlessWindowOnHomePage()
        Run(Sub()
                ' The main window starts borderless, shows the configured version in the status
                ' strip and keeps a minimum size of 1366x720.
                Assert.Equal(FormBorderStyle.None, main.FormBorderStyle)
                Assert.Equal(Config.AppVersion, main.Controls.OfType(Of StatusStrip).Single().Items("lblVersionInfo").Text)
                Assert.Equal("LightMV", main.Text)
                Assert.NotNull(main.Icon)
                Assert.Equal(New Size(1366, 720), main.MinimumSize)
            End Sub)
        ' The start page is the home page with border=none&appfrom=win added.
        Assert.Equal("https://mv.example/templates?border=none&appfrom=win", Address(main))
    End Sub

    <Fact>
    Public Sub Job02_HomeHostRequestsGetTheQuery()
        ' A request to the home host gets the two parameters appended after its own query with &,
        ' giving id=3&border=none&appfrom=win; any other host is left as entered.
        Enter(main, "https://mv.example/video?id=3")
        Assert.Equal("https://mv.example/video?id=3&border=none&appfrom=win", Address(main))
        Enter(main, "https://other.example/page")
        Assert.Equal("https://other.example/page", Address(main))
    End Sub

    <Fact>
    Public Sub Job03_ExternalRequestOpensInSystemBrowser()
        ' The #external mark sends the address, without the mark, to the system opener, and the
        ' window stays on the start page.
        Enter(main, "https://other.example/help#external")
        Assert.Equal("https://other.example/help" & vbLf, Opened())
        Assert.Equal("https://mv.example/templates?border=none&appfrom=win", Address(main))
    End Sub

    <Fact>
    Public Sub Job04_DownloadRequestAddsRowThatCompletes()
        ' 50000 bytes cycling through 0 to 250, so a lost or reordered block changes the file;
        ' 50000/1024 = 48.83, which the size column shows as "48.8 KB".
        Dim video = Enumerable.Range(0, 50000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim task = Serve("/task4.json", $"{{""data"":{{""url"":""{Serve("/video4.mp4", video)}""}}}}")
        ' The download request is the task address plus app-action, task_id and a %20-encoded
        ' title, which appears decoded in the title column.
        Enter(main, task & "?app-action=download&task_id=42&task_title=Intro%20video")
        Assert.True(WaitFor(Function() Rows().Any(Function(r) r.Text = "42" AndAlso r.Status = DownloadStatus.Completed)))
        Dim row = Rows().Single(Function(r) r.Text = "42")
        Run(Sub()
                Assert.Equal("Intro video", row.SubItems(1).Text)
                Assert.Equal("48.8 KB", row.SubItems(2).Text)
                Assert.Equal("100%", row.SubItems(3).Text)
            End Sub)
        ' The saved file is named id-title-.mp4 in the output folder and must match the served
        ' bytes exactly.
        Assert.Equal(video, IO.File.ReadAllBytes(IO.Path.Combine(Output, "42-Intro video-.mp4")))
        Assert.Equal("https://mv.example/templates?border=none&appfrom=win", Address(main))
    End Sub

    <Fact>
    Public Sub Job05_DownloadManagerActsOnSelectedRows()
        ' The manager is opened from the status strip button rather than called directly.
        Run(Sub() main.Controls.OfType(Of StatusStrip).Single().Items("btnOpenDownloadManager").PerformClick())
        Dim m = Manager()
        Assert.True(Run(Function() m.Visible))
        ' New Byte(200000) gives 200001 zero bytes under /slow/, so the download is still running
        ' when it is paused.
        Dim slow = Serve("/task5.json", $"{{""data"":{{""url"":""{Serve("/slow/video5.mp4", New Byte(200000) {})}""}}}}")
        Run(Sub() m.AddDownload(slow, "5", "Slow"))
        Dim row = Rows().Single(Function(r) r.Text = "5")
        ' Each press selects the row first, because the toolbar buttons act on the selected rows.
        Dim press = Sub(button As String)
                        Run(Sub()
                                row.Selected = True
                                CType(m.Controls("ToolStrip1"), ToolStrip).Items(button).PerformClick()
                            End Sub)
                    End Sub
        ' Waiting for progress makes the pause stop a running download rather than one that has
        ' not begun.
        Assert.True(WaitFor(Function() row.Progress > 0))
        press("btnPause")
        Assert.Equal(DownloadStatus.Paused, Run(Function() row.Status))
        ' As a person would, let the cancelled download end before starting again.
        Threading.Thread.Sleep(1000)
        ' Start on a paused row turns it back to Downloading at once.
        press("btnStart")
        Assert.Equal(DownloadStatus.Downloading, Run(Function() row.Status))
        ' Remove drops the row and also its entry in the tasks file, where rows are saved with an
        ' "id" field.
        press("btnRemove")
        Assert.Empty(Rows().Where(Function(r) r.Text = "5"))
        Assert.DoesNotContain("""id"":""5""", IO.File.ReadAllText(Config.TasksFile))
        press("btnOpenFolder")
        Assert.Equal(Output & vbLf, Opened())
        Run(Sub() m.Close())
        ' Closing the manager hides it without disposing it, so the shared Instance can be shown
        ' again.
        Assert.False(Run(Function() m.Visible OrElse m.IsDisposed))
    End Sub

    <Fact>
    Public Sub Job06_RowsComeBackAfterRestart()
        ' A task with no url makes the row fail, and Failed is the state that must come back after
        ' the restart.
        Dim task = Serve("/task6.json", "{""data"":{}}")
        Enter(main, task & "?app-action=download&task_id=6&task_title=Kept")
        Assert.True(WaitFor(Function() Rows().Any(Function(r) r.Text = "6" AndAlso r.Status = DownloadStatus.Failed)))
        ' Sent without waiting for a result, because the exit question must first be answered with
        ' Answer.
        EnterLater(main, "AppObject.invokeApp('{""action"":""close-window""}')")
        Answer("Yes")
        Assert.True(WaitFor(Function() main.IsDisposed))
        ' Disposing the old manager means the rows seen after the restart come from the saved
        ' tasks, not from the old list.
        Run(Sub() frmDownloadManager.Instance.Dispose())
        Dim again = StartMain()
        Try
            Run(Sub() frmDownloadManager.Instance.Show())
            Dim row = Rows().Single(Function(r) r.Text = "6")
            Assert.Equal("Kept", Run(Function() row.SubItems(1).Text))
            Assert.Equal(DownloadStatus.Failed, row.Status)
        Finally
            Close(again)
        End Try
    End Sub

    <Fact>
    Public Sub Job07_WindowActions()
        ' Maximize answers state 2 with its name; minimize is checked against the window's own
        ' state name rather than a fixed one.
        Assert.Equal(JToken.Parse("{""state"":2,""desc"":""Maximized""}"), Bridge("maximize-window")("data"))
        Assert.Equal("Normal", Bridge("normalize-window")("data")("desc").ToString())
        Assert.Equal(Run(Function() main.WindowState.ToString()), Bridge("minimize-window")("data")("desc").ToString())
        Bridge("normalize-window")
        ' Border 1 gives a sizable frame and 0 makes the window borderless again; move-window
        ' answers with null data.
        Bridge("border-window", "{""border"":1}")
        Assert.Equal(FormBorderStyle.Sizable, Run(Function() main.FormBorderStyle))
        Bridge("border-window", "{""border"":0}")
        Assert.Equal(FormBorderStyle.None, Run(Function() main.FormBorderStyle))
        Assert.Equal(JTokenType.Null, Bridge("move-window")("data").Type)
        EnterLater(main, "AppObject.invokeApp('{""action"":""close-window""}')")
        ' Answering No to the exit question leaves the window open.
        Answer("No")
        Assert.True(Run(Function() main.Visible))
    End Sub

    <Fact>
    Public Sub Job08_OpenUrlOpensWebAddressesAndFolders()
        ' Web addresses and existing folders go to the opener; a missing folder and an ftp address
        ' are refused, so no opener log is written for them.
        Bridge("open-url", "{""url"":""https://mv.example/faq""}")
        Assert.Equal("https://mv.example/faq" & vbLf, Opened())
        Bridge("open-url", $"{{""url"":""{Root}""}}")
        Assert.Equal(Root & vbLf, Opened())
        Bridge("open-url", "{""url"":""/no/such/folder""}")
        Bridge("open-url", "{""url"":""ftp://mv.example/file""}")
        Assert.False(IO.File.Exists(OpenedLog))
    End Sub

    <Fact>
    Public Sub Job09_AppInfo()
        ' The app id, the version and the home url come back under app_info and url_info.
        Dim data = Bridge("get-app-info")("data")
        Assert.Equal(341, CInt(data("app_info")("app_id")))
        Assert.Equal(Config.AppVersion, data("app_info")("version").ToString())
        Assert.Equal("https://mv.example/", data("url_info")("home").ToString())
    End Sub

    <Fact>
    Public Sub Job10_ConfigAndLanguageSwitch()
        ' The Finally sets English back even when an assert fails, so later tests still see
        ' English titles and texts.
        Try
            Assert.Equal("English", Bridge("get-config", "{""key"":""Language""}")("data")("value").ToString())
            Assert.True(CBool(Bridge("set-config", "{""key"":""Language"",""value"":""Chinese""}")("data")("result")))
            ' set-config writes to the Main section of the app INI and switches the window title
            ' and the shared texts at once.
            Assert.Equal("Chinese", Zenvitor.CommUtilities.Utils.INI.GetINI("Main", "Language", "", Config.AppConfigFile))
            Assert.Equal("LightMV 中文版", Run(Function() main.Text))
            Assert.Equal("确定要退出吗？", Zenvitor.CommUtilities.Lang.GetComm("ExitConfirm"))
        Finally
            Bridge("set-config", "{""key"":""Language"",""value"":""English""}")
        End Try
        Assert.Equal("LightMV", Run(Function() main.Text))
    End Sub

    <Fact>
    Public Sub Job11_FeedbackCarriesTheLogs()
        ' The line logged just before must turn up in the copied lightmv.log, which shows that
        ' feedback copies the current log.
        Logger.Log.i("before feedback")
        EnterLater(main, "AppObject.invokeApp('{""action"":""submit-feedback""}')")
        Dim message = Answer("OK")
        ' Answer returns the text of the message it closed; the folder path runs from Root to the
        ' end of it.
        Dim folder = message.Substring(message.IndexOf(Root))
        Assert.Contains("before feedback", IO.File.ReadAllText(IO.Path.Combine(folder, "lightmv.log")))
    End Sub

    <Fact>
    Public Sub Job12_CheckUpdateComparesVersions()
        ' GetVer reads 99.9.9 from the served text, and as a Version it is newer than the app's,
        ' so the message says it is available.
        Zenvitor.CommUtilities.Utils.INI.WriteINI("Main", "UpdateUrl", Serve("/version", "V99.9.9 (Build 2026/12/01)"), Config.AppConfigFile)
        EnterLater(main, "AppObject.invokeApp('{""action"":""check-update""}')")
        Assert.Contains("99.9.9 is available", Answer("OK"))
    End Sub

    <Fact>
    Public Sub Job13_BrowserFolderAnswersTheChosenFolder()
        ' browser-folder shows a chooser that is answered with OK, then pushes
        ' response-browser-folder with the chosen folder into the page.
        EnterLater(main, $"AppObject.invokeApp('{{""action"":""browser-folder"",""data"":{{""folder"":""{Output}""}}}}')")
        Answer("OK")
        Dim b = Browser(main)
        Assert.True(WaitFor(Function() b.Controls("output").Text.Contains("response-browser-folder")))
        Assert.Equal(Output, JToken.Parse(Run(Function() b.Controls("output").Text))("data")("folder").ToString())
    End Sub

    <Fact>
    Public Sub Job14_WebDebugGoesToTheLog()
        ' web-debug writes its message to the app log after a WebDebug: prefix.
        Bridge("web-debug", "{""message"":""page says hi""}")
        Assert.Contains("WebDebug: page says hi", IO.File.ReadAllText(Config.LogFile))
    End Sub

    <Fact>
    Public Sub Job15_InvokeJsPushesIntoThePage()
        ' The answer is what reached the page: the JSON text, quoted and escaped, as the string
        ' argument to InvokeJs.
        Assert.Equal("InvokeJs(""{\""a\"":1}"")", Enter(main, "AppObject.invokeJs('{""a"":1}')"))
    End Sub

    <Fact>
    Public Sub Job16_ContextMenuCommands()
        ' The test expects command 26500 to start DevTools, 200 to open the log file and 201 to
        ' open the user data folder.
        Dim b = Browser(main)
        Run(Sub()
                b.MenuHandler.OnContextMenuCommand(b, b, Nothing, Nothing, CType(26500, CefMenuCommand), CefEventFlags.None)
                Assert.StartsWith("DevTools", b.Controls("output").Text)
                b.MenuHandler.OnContextMenuCommand(b, b, Nothing, Nothing, CType(200, CefMenuCommand), CefEventFlags.None)
            End Sub)
        Assert.Equal(Config.LogFile & vbLf, Opened())
        Run(Sub() b.MenuHandler.OnContextMenuCommand(b, b, Nothing, Nothing, CType(201, CefMenuCommand), CefEventFlags.None))
        Assert.Equal(Zenvitor.CommUtilities.Config.UserAppDataPath & vbLf, Opened())
    End Sub

    <Fact>
    Public Sub Job17_HandlersForABrowserHost()
        ' With no browser at all the handlers still give fixed answers: OnOpenUrlFromTab True,
        ' OnBeforeBrowse False, resources Continue, external protocols refused.
        Dim requests As New CEF.RequestHandler
        Assert.True(requests.OnOpenUrlFromTab(Nothing, Nothing, Nothing, "https://mv.example/", WindowOpenDisposition.Unknown, True))
        Assert.False(requests.OnBeforeBrowse(Nothing, Nothing, Nothing, Nothing, False))
        Assert.Equal(CefReturnValue.Continue, requests.OnBeforeResourceLoad(Nothing, Nothing, Nothing, Nothing, Nothing))
        Assert.False(requests.OnProtocolExecution(Nothing, Nothing, "mailto:help@mv.example"))
        Dim chooser As New FileDialogCallback
        ' The files from the chooser function go to Continue along with the filter index that was
        ' passed, 2 here.
        Assert.True(New CEF.DialogHandler(Function(filters, multi) New List(Of String) From {"/a.mp4"}).OnFileDialog(Nothing, Nothing, CefFileDialogMode.Open, "", "", Nothing, 2, chooser))
        Assert.Equal("2:/a.mp4", chooser.Answer)
        Dim drop = New CEF.DragDropHandler(Function(files) files.Contains("/b.mp4"))
        ' With mask 19 the handler asks the function, which accepts because the dropped list holds
        ' /b.mp4.
        Assert.True(drop.OnDragEnter(Nothing, Nothing, New DragData({"/b.mp4"}), CType(19, DragOperationsMask)))
        Dim display As New CEF.DisplayHandler
        ' Tooltip and console events both return True.
        Assert.True(display.OnTooltipChanged(Nothing, "tip"))
        Assert.True(display.OnConsoleMessage(Nothing, New ConsoleMessageEventArgs))
    End Sub

    <Fact>
    Public Sub Job18_ExitAsksAndSavesTheSize()
        ' A size set while the window runs is saved as WxH in the INI when exit is confirmed.
        Run(Sub() main.Size = New Size(1400, 800))
        EnterLater(main, "AppObject.invokeApp('{""action"":""close-window""}')")
        Answer("No")
        Dim b = Browser(main)
        ' After No the page receives response-close-window with null data and the window is not
        ' disposed.
        Assert.True(WaitFor(Function() b.Controls("output").Text = "{""action"":""response-close-window"",""data"":null}"))
        Assert.False(Run(Function() main.IsDisposed))
        EnterLater(main, "AppObject.invokeApp('{""action"":""close-window""}')")
        Answer("Yes")
        ' After Yes the window is hidden and 1400x800 is read back from MainWindowSize.
        Assert.True(WaitFor(Function() Not main.Visible))
        Assert.Equal("1400x800", Zenvitor.CommUtilities.Utils.INI.GetINI("Main", "MainWindowSize", "", Config.AppConfigFile))
    End Sub

    <Fact>
    Public Sub Job19_BorderlessWindowResizesMovesAndDrawsItsBorder()
        ' Calls the protected WndProc by reflection and returns the Message as WndProc left it,
        ' since a ByRef argument is written back into args.
        Dim send = Function(msg As Integer, wParam As Integer, lParam As Integer) As Message
                       Dim m = Message.Create(main.Handle, msg, New IntPtr(wParam), New IntPtr(lParam))
                       Dim args = New Object() {m}
                       GetType(frmMain).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, args)
                       Return CType(args(0), Message)
                   End Function
        Run(Sub()
                main.Location = New Point(100, 100)
                Dim corner = main.PointToScreen(New Point(1, 1))
                ' WM_NCHITTEST with screen coordinates packed as Y<<16 Or X: client point (1,1)
                ' must give 13 (HTTOPLEFT) and the middle gives 0.
                Assert.Equal(13, send(&H84, 0, corner.Y << 16 Or corner.X).Result.ToInt32())
                Dim middle = main.PointToScreen(New Point(500, 300))
                Assert.Equal(0, send(&H84, 0, middle.Y << 16 Or middle.X).Result.ToInt32())
                ' A left-button press at (300,300) and a move to (330,320) drag the window by
                ' (30,20), from (100,100) to (130,120).
                Cursor.Position = New Point(300, 300)
                send(&H201, 1, 0)
                Cursor.Position = New Point(330, 320)
                send(&H200, 1, 0)
                Assert.Equal(New Point(130, 120), main.Location)
                Using bmp As New Bitmap(main.Width, main.Height)
                    main.DrawToBitmap(bmp, New Rectangle(Point.Empty, main.Size))
                    ' The pixel on the left edge, halfway down, must be the drawn border colour
                    ' 238,238,238.
                    Assert.Equal(Color.FromArgb(238, 238, 238).ToArgb(), bmp.GetPixel(0, main.Height \ 2).ToArgb())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Job20_ErrorsGoToTheLog()
        ' Bad JSON makes invokeApp return "null" and writes the JsonReaderException to the log as
        ' ERROR.
        Assert.Equal("null", Enter(main, "AppObject.invokeApp('{not json')"))
        Assert.Contains("ERROR Newtonsoft.Json.JsonReaderException", IO.File.ReadAllText(Config.LogFile))
    End Sub
End Class
