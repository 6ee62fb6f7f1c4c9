Imports System.Reflection
Imports CefSharp
Imports CefSharp.WinForms
Imports Zenvitor.CommUtilities.Utils

''' <summary>
''' The rules, branches and error paths that the jobs rest on.
''' </summary>
Public Class RuleTests

    Public Sub New()
        Ui.Start()
    End Sub

    ''' <summary>
    ''' Both helpers work on the Main section of the app INI file.
    ''' </summary>
    Private Shared Sub SetIni(key As String, value As String)
        INI.WriteINI("Main", key, value, Config.AppConfigFile)
    End Sub

    Private Shared Function GetIni(key As String) As String
        Return INI.GetINI("Main", key, "", Config.AppConfigFile)
    End Function

    <Fact>
    Public Sub HomePageFollowsAppTypeThenLanguage()
        ' m_apptype is cleared before each GetHomePage call, so the AppType just written is the
        ' one that is read.
        Dim appType = GetType(Config).GetField("m_apptype", BindingFlags.NonPublic Or BindingFlags.Static)
        Try
            ' A non-empty AppType wins over the language; without one, Chinese gets its own host,
            ' English the plain path and German a /de/ path.
            For Each c In {("Chinese", "", "https://mv-cn.example/templates"), ("English", "", "https://mv.example/templates"),
                           ("German", "", "https://mv.example/de/templates"), ("Chinese", "ads-spring", "https://mv-ads.example/templates")}
                SetIni("Language", c.Item1)
                SetIni("AppType", c.Item2)
                appType.SetValue(Nothing, "")
                Assert.Equal(c.Item3, Config.GetHomePage())
            Next
        Finally
            ' Restores the English, no-AppType setup that the other tests expect.
            SetIni("Language", "English")
            SetIni("AppType", "")
            appType.SetValue(Nothing, "")
        End Try
    End Sub

    <Fact>
    Public Sub AppConfDefaultsAndLanguageEvent()
        Dim raised As New List(Of String)
        Dim handler As Config.OnLanguageChangedEventHandler = Sub(language) raised.Add(language)
        AddHandler Config.OnLanguageChanged, handler
        Try
            Run(Sub()
                    ' An empty Language reads back as English and unknown keys give the default
                    ' that was passed in; only setting English raises OnLanguageChanged, and only
                    ' once.
                    Config.SetAppConf("Language", "")
                    Assert.Equal("English", Config.GetAppConf("Language"))
                    Assert.Equal("quality", Config.GetAppConf("ConvertPriority"))
                    Assert.Equal("fallback", Config.GetAppConf("NoSuchKey", "fallback"))
                    Config.SetAppConf("Language", "English")
                    ' An empty OutputFolder is replaced by a folder inside MyDocuments; the
                    ' Finally puts the test output folder back.
                    Config.SetAppConf("OutputFolder", "")
                End Sub)
            Assert.Equal({"English"}, raised)
            Assert.Equal(Config.MyDocuments, IO.Path.GetDirectoryName(GetIni("OutputFolder")))
        Finally
            RemoveHandler Config.OnLanguageChanged, handler
            SetIni("OutputFolder", Output)
        End Try
    End Sub

    <Fact>
    Public Sub WindowSizeReadScaledAndEmptyWhenNoneSaved()
        Try
            ' With a scale of 1.5 the size is saved unscaled as 1000x600 and reads back as
            ' 1500x900; an empty saved size reads as Size.Empty.
            Config.DpiScale = 1.5
            SetIni("MainWindowSize", "")
            Assert.Equal(Size.Empty, Config.WindowSize)
            Config.WindowSize = New Size(1000, 600)
            Assert.Equal("1000x600", GetIni("MainWindowSize"))
            Assert.Equal(New Size(1500, 900), Config.WindowSize)
        Finally
            Config.DpiScale = 1
            SetIni("MainWindowSize", "")
        End Try
    End Sub

    <Fact>
    Public Sub AppVersionFallsBackToTheFileVersion()
        Try
            ' A text that holds a version is returned as written; text with no version, or no
            ' text, gives V plus the executable's file version.
            SetIni("Version", "V2.0.3 (Build 2026/01/02)")
            Assert.Equal("V2.0.3 (Build 2026/01/02)", Config.AppVersion)
            Dim fileVersion = "V" & FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion
            SetIni("Version", "beta")
            Assert.Equal(fileVersion, Config.AppVersion)
            SetIni("Version", "")
            Assert.Equal(fileVersion, Config.AppVersion)
        Finally
            SetIni("Version", "")
        End Try
    End Sub

    Private Shared Function NewList() As ListView
        ' Reading Handle creates the native list control before any rows are made on it.
        Return Run(Function()
                       Dim list As New ListView
                       Dim handle = list.Handle
                       Return list
                   End Function)
    End Function

    <Fact>
    Public Sub RowComesBackFromItsJson()
        Dim list = NewList()
        Run(Sub()
                ' 2048 bytes shows as "2 KB" and 50 as "50%", and CreatedAt is shown as yyyy-MM-dd
                ' HH:mm:ss; the rebuilt row serializes to the same JSON, so no field is lost.
                Dim row As New DownloadListviewItem(list, "http://127.0.0.1/task.json", "7", "Seven") With {
                    .Size = 2048, .Progress = 50, .Status = DownloadStatus.Failed, .CreatedAt = New Date(2026, 12, 14, 19, 14, 5)}
                Dim json = SerializeObjectToJsonString(row.ToObject())
                Dim back As New DownloadListviewItem(list, ParseJson(json))
                Assert.Equal(json, SerializeObjectToJsonString(back.ToObject()))
                Assert.Equal({"7", "Seven", "2 KB", "50%", "2026-12-14 19:14:05"}, back.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub RowEndsFailedOrPaused()
        ' Three ends for a row: a task with no url fails with an empty log, a 404 url fails with
        ' 404 in the log, and stopping a running download leaves it Paused.
        Dim noUrl = Serve("/nourl.json", "{""data"":{}}")
        Dim missing = Serve("/missing.json", $"{{""data"":{{""url"":""{Server}gone.mp4""}}}}")
        Dim slow = Serve("/slowtask.json", $"{{""data"":{{""url"":""{Serve("/slow/paused.mp4", New Byte(100000) {})}""}}}}")
        Dim list = NewList()
        Dim rows = Run(Function() {noUrl, missing, slow}.Select(Function(url, i) New DownloadListviewItem(list, url, "r" & i, "Row")).ToList())
        Run(Sub() rows.ForEach(Sub(row) row.StartDownload()))
        Assert.True(WaitFor(Function() rows(2).Progress > 0))
        Run(Sub() rows(2).StopDownload())
        Assert.True(WaitFor(Function() rows(0).Status = DownloadStatus.Failed AndAlso rows(1).Status = DownloadStatus.Failed))
        ' Gives the stopped download time to end before its status is checked.
        Threading.Thread.Sleep(500)
        Assert.Equal(DownloadStatus.Paused, rows(2).Status)
        Assert.Equal("", rows(0).Log)
        Assert.Contains("404", rows(1).Log)
    End Sub

    <Fact>
    Public Sub InvokeAppAnswersAndInvokeJsDropsOnlyCrLf()
        ' A string answer is returned as it is, any other answer is serialized to JSON, and with
        ' no handler the result is "".
        Assert.Equal("plain", New CEF.AppObject(Nothing, Function(s, e) "plain").invokeApp("x"))
        Assert.Equal("{""echo"":""x""}", New CEF.AppObject(Nothing, Function(s, e) New With {.echo = e}).invokeApp("x"))
        Assert.Equal("", New CEF.AppObject(Nothing, Nothing).invokeApp("x"))
        Dim page = Run(Function() New ChromiumWebBrowser("about:blank"))
        ' Only CR LF pairs are removed; a lone LF or CR stays in the text that reaches the page.
        Run(Sub() Call New CEF.AppObject(page, Nothing).invokeJs("a" & vbCrLf & "b" & vbLf & "c" & vbCr & "d"))
        Assert.Equal("InvokeJs(""ab" & vbLf & "c" & vbCr & "d"")", Run(Function() page.Controls("output").Text))
    End Sub

    <Fact>
    Public Sub MenuHandlerEmptiesTheMenu()
        Dim model As New MenuModel
        Dim menu As New CEF.MenuHandler
        ' The menu is cleared, a Nothing model is accepted, and commands the handler doesn't own,
        ' such as Reload, return False.
        menu.OnBeforeContextMenu(Nothing, Nothing, Nothing, Nothing, model)
        Assert.True(model.Cleared)
        menu.OnBeforeContextMenu(Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.False(menu.OnContextMenuCommand(Nothing, Nothing, Nothing, Nothing, CefMenuCommand.Reload, CefEventFlags.None))
    End Sub

    <Fact>
    Public Sub DialogHandlerCancelsWithoutFiles()
        ' Both Nothing and an empty list from the chooser end in Cancel, while OnFileDialog still
        ' returns True.
        For Each chosen In {Nothing, New List(Of String)}
            Dim callback As New FileDialogCallback
            Assert.True(New CEF.DialogHandler(Function(filters, multi) chosen).OnFileDialog(Nothing, Nothing, CefFileDialogMode.Open, "", "", Nothing, 0, callback))
            Assert.Equal("cancel", callback.Answer)
        Next
        Dim multiselect As New List(Of Boolean)
        Dim ask = New CEF.DialogHandler(Function(filters, multi)
                                            multiselect.Add(multi)
                                            Return Nothing
                                        End Function)
        ' The expected result is several files for modes 1 and &H2000001, and one file for 0 and
        ' 3.
        For Each mode In {0, 1, 3, &H2000001}
            ask.OnFileDialog(Nothing, Nothing, CType(mode, CefFileDialogMode), "", "", Nothing, 0, New FileDialogCallback)
        Next
        Assert.Equal({False, True, False, True}, multiselect)
    End Sub

    <Fact>
    Public Sub DragDropHandlerAsksOnlyForMask19()
        ' Every mask other than 19 is refused before the file function is asked; with no function,
        ' even 19 is refused.
        Dim asked = 0
        Dim drop = New CEF.DragDropHandler(Function(files)
                                               asked += 1
                                               Return True
                                           End Function)
        For Each mask In {0UI, 1UI, 3UI, 17UI, 23UI, UInteger.MaxValue}
            Assert.False(drop.OnDragEnter(Nothing, Nothing, New DragData({"/a"}), CType(mask, DragOperationsMask)))
        Next
        Assert.Equal(0, asked)
        Assert.False(New CEF.DragDropHandler(Nothing).OnDragEnter(Nothing, Nothing, New DragData({"/a"}), CType(19, DragOperationsMask)))
    End Sub

    <Fact>
    Public Sub BridgeWithoutDataOrAction()
        ' Without data, open-url opens the output folder and get-config answers with an empty key
        ' and value; without an action the reply is response- with null data.
        Dim main = StartMain()
        Try
            Enter(main, "AppObject.invokeApp('{""action"":""open-url""}')")
            Assert.Equal(Output & vbLf, Opened())
            Assert.Equal("{""action"":""response-get-config"",""data"":{""key"":"""",""value"":""""}}", Enter(main, "AppObject.invokeApp('{""action"":""get-config""}')"))
            Assert.Equal("{""action"":""response-"",""data"":null}", Enter(main, "AppObject.invokeApp('{}')"))
        Finally
            Close(main)
        End Try
    End Sub
End Class
