Imports System.Xml
Imports CefSharp
Imports CefSharp.WinForms
Imports Zenvitor.CommUtilities
Imports Newtonsoft.Json.Linq

''' <summary>
''' Main window of the app. It hosts a Chromium browser that shows the configured home page. Page
''' requests are checked to pick out external links and download links. A script object lets the
''' page drive the window. When the window has no frame, the form does its own resize hit-testing
''' and dragging.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Created in OnLoad, so it stays Nothing until then; the "border-window" action depends on it
    ''' having been created.
    ''' </summary>
    Private m_browser As ChromiumWebBrowser = Nothing
    ''' <summary>
    ''' Set in OnLoad before the browser exists. While it is still empty, Query.Contains("") is
    ''' True, so nothing would be appended to home-domain requests.
    ''' </summary>
    Private m_uri_query As String = ""
    Private m_home_page As String = Config.GetHomePage()
    ''' <summary>
    ''' Field initializers run before the constructor body. This keeps only the host (no scheme,
    ''' port or path) and throws during construction if the home page is not an absolute URI.
    ''' </summary>
    Private m_home_domain As String = New Uri(m_home_page).Host
    ''' <summary>
    ''' Fixed at True here; it chooses the frameless window, the script binding and the
    ''' "border=none" part of the query string.
    ''' </summary>
    Private border_none As Boolean = True

#Region "API"

    ''' <summary>
    ''' Non-client hit-test message, answered in WndProc so the frameless window still has resize
    ''' edges and corners.
    ''' </summary>
    Private Const WM_NCHITTEST As Integer = &H84

    Private Const WM_MOUSEMOVE As Integer = &H200
    ''' <summary>
    ''' Left-button messages that reach the form itself; WndProc uses them to drag the window by
    ''' hand.
    ''' </summary>
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const MK_LBUTTON As Integer = &H1

    ''' <summary>
    ''' Hit-test codes returned in m.Result to tell Windows which edge or corner the cursor is on.
    ''' </summary>
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17

    ''' <summary>
    ''' Cursor position relative to the form's top-left corner, in screen pixels, captured on button
    ''' down and reused on every drag move.
    ''' </summary>
    Private OffSet As Point = Point.Empty

#End Region

    ''' <summary>
    ''' Guarded by IsInitialized because CEF can be initialized only once per process. Failures are
    ''' logged and swallowed, so the form still opens, but the browser created in OnLoad then has no
    ''' working engine.
    ''' </summary>
    Private Shared Sub InitializeCefSettings()
        Try
            If CefSharp.Cef.IsInitialized Then Return

            Dim settings As CefSettings = New CefSettings()
            settings.CachePath = Config.CefCacheDir
            settings.UserAgent = Config.UserAgent
            settings.CefCommandLineArgs.Add("enable-media-stream", "1")

            settings.CefCommandLineArgs.Add("allow-file-access-from-files", "1")

            ' High-DPI support must be enabled before Cef.Initialize to take effect.
            CefSharp.Cef.EnableHighDPISupport()

            CefSharp.Cef.Initialize(settings)
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the shared library the window handle and icon; together with the next two builders it
    ''' feeds CommInfo.Init.
    ''' </summary>
    Private Function GetCommWindowInfo() As CommWindowInfo
        Return New CommWindowInfo With {
            .Handle = Handle,
            .Icon = My.Resources.icon
        }
    End Function

    ''' <summary>
    ''' Rebuilt whenever the language changes, so the localized values stored in CommInfo follow the
    ''' current Config values.
    ''' </summary>
    Private Function GetCommAppInfo() As CommAppInfo
        Return New CommAppInfo With {
            .AppID = Config.AppInfo.ID,
            .AppType = Config.AppType,
            .Version = Config.AppVersion,
            .Language = Config.AppLanguage,
            .ActivateType = enumAppActivateType.VIPVerify,
            .UpdateVIPStatusInside = True
        }
    End Function

    Private Function GetCommUrlInfo() As CommUrlInfo
        Return New CommUrlInfo With {
            .Home = Config.AppInfo.ProductUrl,
            .Order = Config.AppInfo.StoreUrl,
            .Renew = Config.AppInfo.StoreUrl,
            .Forum = Config.AppInfo.ForumUrl,
            .FAQ = Config.AppInfo.FAQUrl,
            .Support = Config.AppInfo.SupportUrl
        }
    End Function

    ''' <summary>
    ''' For each XML file in a fixed folder, finds item nodes under the root that have an attribute
    ''' whose value matches one of the listed keys. Each match is written as a name/text line, and
    ''' the lines are saved under the same file name in a second fixed folder. A node matching
    ''' several attributes is written once per match.
    ''' </summary>
    Private Sub LoadLang()
        Dim dir = "E:\Zenvitor\Source\windows\VideoDownloadCapture\trunk\src\VideoDownloadCapture\Bin\Debug\Lang"
        Dim files = IO.Directory.GetFiles(dir, "*.xml")

        For Each f In files
            Dim sb As New Text.StringBuilder
            Dim keys = New String() {
                "start",
                "pause",
                "remove",
                "open_folder",
                "tab_download",
                "title",
                "download_listheader_size",
                "download_listheader_filename",
                "download_listheader_progress"
            }

            Dim xdoc = New XmlDocument()
            xdoc.Load(f)
            Dim xlist = xdoc.SelectNodes("/Zenvitor/item")

            For Each xnode As XmlNode In xlist
                For Each key In keys
                    For Each attr In xnode.Attributes
                        If attr IsNot Nothing AndAlso
                           attr.value = key Then
                            Dim val = xnode.InnerText
                            sb.AppendLine($"<item name=""{key}"">{val}</item>")
                        End If
                    Next
                Next
            Next

            IO.File.WriteAllText("E:\Zenvitor\Source\windows\LightMV\Lang\" &
                                 IO.Path.GetFileName(f),
                                 sb.ToString())
        Next
    End Sub


    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' Must run before reading DpiScaleFactorX. OnClosing uses Config.DpiScale to store the
        ' window size in unscaled units.
        DpiHelper.SetDpiAware()
        Config.DpiScale = DpiHelper.DpiScaleFactorX

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Icon = My.Resources.icon
        MinimumSize = Config.MinimumSize
        Font = SystemFonts.DefaultFont

        lblVersionInfo.Text = Config.AppVersion

        ' For a Size structure, Nothing means Size.Empty (0×0), so an unset stored size makes the
        ' window open maximized.
        If Config.WindowSize <> Nothing Then
            Size = Config.WindowSize
        Else
            WindowState = FormWindowState.Maximized
        End If

        Try

            ' Must come before anything reads CommInfo.AppInfo, including the title below and the
            ' language handler.
            CommInfo.Init(GetCommWindowInfo(), GetCommAppInfo(), GetCommUrlInfo())

            ' Sets the new language first, then rebuilds the info objects and the title, so the
            ' localized name matches the chosen language.
            AddHandler Config.OnLanguageChanged,
            Sub(languageName As String)
                Lang.CurrentLanguageName = languageName
                CommInfo.AppInfo = GetCommAppInfo()
                CommInfo.UrlInfo = GetCommUrlInfo()

                Text = CommInfo.AppInfo.LocalizedName
            End Sub

            ' Runs here so CEF is ready before OnLoad creates the browser control.
            InitializeCefSettings()

            Text = CommInfo.AppInfo.LocalizedName

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Try

            btnOpenDownloadManager.Text = Lang.GetComm("Download")

            ' The 2-pixel padding leaves a strip of the form around the browser. In that strip
            ' OnPaint draws the border and WndProc receives the mouse messages it needs for
            ' resizing and dragging.
            If border_none Then

                FormBorderStyle = FormBorderStyle.None

                AllowDrop = True

                Padding = New Padding(2)

            Else

                FormBorderStyle = FormBorderStyle.Sizable

            End If

            ' Example: AppType "pro" with border_none gives "border=none&apptype=pro&appfrom=win";
            ' an empty AppType gives "border=none&appfrom=win".
            If String.IsNullOrEmpty(Config.AppType) Then
                m_uri_query =
                    If(border_none, "border=none&appfrom=win", "appfrom=win")
            Else
                m_uri_query =
                    If(border_none, $"border=none&apptype={Config.AppType}&appfrom=win", $"apptype={Config.AppType}&appfrom=win")
            End If


            m_browser = New ChromiumWebBrowser(m_home_page)

            If border_none Then

                ' Legacy binding must be on for RegisterJsObject. The page then calls AppObject,
                ' which passes JSON strings to InvokeAppCallback.
                CefSharpSettings.LegacyJavascriptBindingEnabled = True

                Dim objForScript = New CEF.AppObject(m_browser, AddressOf InvokeAppCallback)

                m_browser.RegisterJsObject("AppObject", objForScript)

            End If

            ' The handlers are assigned before the control is added to the form, so they are in
            ' place when the first page request goes out.
            m_browser.MenuHandler = New CEF.MenuHandler()

            Dim rh = New CEF.RequestHandler

            rh.BeforeResourceLoadCallback = AddressOf OnBeforeResourceLoadCallback

            m_browser.RequestHandler = rh


            Controls.Add(m_browser)

            frmDownloadManager.ParentContainer = Me

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

    End Sub

    ''' <summary>
    ''' If the user answers No, e.Cancel keeps the window open. On Yes the size is saved in unscaled
    ''' units: 1920×1080 at scale 1.5 is stored as 1280×720, with VB rounding the Double quotients
    ''' to whole numbers.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)

        Try
            If MsgBox(
                Lang.GetComm("ExitConfirm"),
                MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                CommInfo.AppInfo.LocalizedName
            ) = MsgBoxResult.Yes Then

                Hide()

                Config.WindowSize =
                    New Size(Width / Config.DpiScale, Height / Config.DpiScale)

                CommInfo.Dispose()
            Else
                e.Cancel = True
            End If

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a light-grey one-pixel frame on the form's outer pixels; using Width-1 and Height-1
    ''' keeps each line inside the surface.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g = e.Graphics
        Dim p = New Pen(Color.FromArgb(238, 238, 238))
        g.DrawLine(p, New Point(0, 0), New Point(0, Height - 1))
        g.DrawLine(p, New Point(0, Height - 1), New Point(Width - 1, Height - 1))
        g.DrawLine(p, New Point(Width - 1, 0), New Point(Width - 1, Height - 1))
        g.DrawLine(p, New Point(0, 0), New Point(Width - 1, 0))
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Runs for every resource request. Because it is called off the UI thread, form work goes
    ''' through Invoke. The checks are tried in order: external link, download link, then
    ''' home-domain query tagging.
    ''' </summary>
    Private Function OnBeforeResourceLoadCallback(request As IRequest) As CefReturnValue
        Dim requestUri = New Uri(request.Url)

        ' A URL ending in exactly "#external" has the marker removed. If what remains is an http
        ' or https URL, it is handed to the system to open. Either way the browser request is
        ' cancelled.
        If requestUri.Fragment = "#external" Then
            Dim externalUrl = request.Url.Replace("#external", "")

            If IsWebUrl(externalUrl) Then
                Utils.OpenFile(externalUrl)
            End If

            Return CefReturnValue.Cancel
        End If

        ' The full URL goes to the download manager with task_id (default "") and task_title
        ' (default "New Video"). The request is cancelled so the browser itself never loads it.
        If requestUri.Query.Contains("app-action=download") Then
            Dim qdict = Utils.ParseQueryStringToDictionary(requestUri.Query)

            Dim task_id = Utils.GetValueFromDictionary(qdict, "task_id", "")
            Dim task_title = Utils.GetValueFromDictionary(qdict, "task_title", "New Video")

            Invoke(Sub()
                       frmDownloadManager.Instance.Show()
                       frmDownloadManager.Instance.AddDownload(request.Url, task_id, task_title)
                       frmDownloadManager.Instance.Activate()
                   End Sub)

            Return CefReturnValue.Cancel
        End If

        ' Adds the app query to home-domain requests that lack it. "/page" becomes
        ' "/page?border=none&appfrom=win" and "/page?a=1" becomes
        ' "/page?a=1&border=none&appfrom=win". The Contains check stops the query from being
        ' appended twice.
        If requestUri.Host = m_home_domain AndAlso
           Not requestUri.Query.Contains(m_uri_query) Then

            If String.IsNullOrEmpty(requestUri.Query) Then
                request.Url += $"?{m_uri_query}"
            Else
                request.Url += $"&{m_uri_query}"
            End If
        End If

        Return CefReturnValue.Continue
    End Function

    ''' <summary>
    ''' True only for absolute http or https URIs; a relative path, a file: URI or an empty string
    ''' gives False.
    ''' </summary>
    Private Shared Function IsWebUrl(value As String) As Boolean
        Dim parsed As Uri = Nothing
        Return Uri.TryCreate(value, UriKind.Absolute, parsed) AndAlso
               (parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps)
    End Function

    Private Sub btnOpenDownloadManager_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

    End Sub

    ''' <summary>
    ''' Shows and brings forward the single download manager instance instead of creating a new one.
    ''' </summary>
    Private Sub btnOpenDownloadManager_Click(sender As Object, e As EventArgs) Handles btnOpenDownloadManager.Click
        frmDownloadManager.Instance.Show()
        frmDownloadManager.Instance.Activate()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)

        If m.Msg = WM_NCHITTEST Then

            ' LParam carries screen X in the low 16 bits and Y in the high 16 bits. Shifting left
            ' then right by 16 sign-extends X, so negative coordinates on monitors left of the
            ' primary stay negative.
            Dim formCursorPosition As Point = New Point(((m.LParam.ToInt32() And &HFFFF) << 16) >> 16, m.LParam.ToInt32() >> 16)
            formCursorPosition = Me.PointToClient(formCursorPosition)

            ' A 4-pixel band counts as an edge. Corners are tested before plain edges, so client
            ' point (2,2) gives HTTOPLEFT and (2,300) gives HTLEFT. Matches return without calling
            ' the base WndProc; every other point falls through to default handling.
            Dim atTop As Boolean = formCursorPosition.Y < ClientRectangle.Y + 4
            Dim atLeft As Boolean = formCursorPosition.X < ClientRectangle.X + 4
            Dim atRight As Boolean = formCursorPosition.X > Width - 4
            Dim atBottom As Boolean = formCursorPosition.Y > Height - 4

            If atTop And atLeft Then
                m.Result = CType(HTTOPLEFT, System.IntPtr)
                Return
            ElseIf atTop And atRight Then
                m.Result = CType(HTTOPRIGHT, System.IntPtr)
                Return
            ElseIf atBottom And atLeft Then
                m.Result = CType(HTBOTTOMLEFT, System.IntPtr)
                Return
            ElseIf atBottom And atRight Then
                m.Result = CType(HTBOTTOMRIGHT, System.IntPtr)
                Return
            ElseIf atLeft Then
                m.Result = CType(HTLEFT, System.IntPtr)
                Return
            ElseIf atTop Then
                m.Result = CType(HTTOP, System.IntPtr)
                Return
            ElseIf atRight Then
                m.Result = CType(HTRIGHT, System.IntPtr)
                Return
            ElseIf atBottom Then
                m.Result = CType(HTBOTTOM, System.IntPtr)
                Return
            End If
        ElseIf m.Msg = WM_LBUTTONDOWN Then
            ' Storing the offset lets later moves keep the same grip point: if the cursor is at
            ' (500,300) and the form at (400,250), the offset is (100,50).
            OffSet = New Point(MousePosition.X - Location.X, MousePosition.Y - Location.Y)
        ElseIf m.Msg = WM_MOUSEMOVE Then
            ' The form moves only when WParam is exactly MK_LBUTTON, so holding Shift or Ctrl
            ' during the drag stops the move.
            If m.WParam.ToInt32() = MK_LBUTTON Then
                Location = New Point(MousePosition.X - OffSet.X, MousePosition.Y - OffSet.Y)
            End If
        End If

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Takes a JSON string of the form {action, data} and returns {action:
    ''' "response-&lt;action&gt;", data: reto}. reto stays Nothing for actions with no result. Any
    ''' exception is logged and Nothing is returned.
    ''' </summary>
    Private Function InvokeAppCallback(sender As CEF.AppObject, e As String) As Object
        Try
            Dim jobj = Utils.ParseJson(e)
            Dim action = CStr(Utils.GetJsonValueFromKey(jobj, "action", ""))
            Dim out = Utils.GetJsonValueFromKey(jobj, {"data"})
            Dim reto = Nothing

            Select Case action
                Case "move-window"
                    ' BeginInvoke lets the script call return at once. Releasing capture and
                    ' sending a caption button-down passes the drag to the system's own move loop,
                    ' which is skipped while maximized.
                    If Invoke(Function() WindowState) <> FormWindowState.Maximized Then
                        BeginInvoke(
                            Sub()
                                Win32.ReleaseCapture()
                                Win32.SendMessage(Handle, Win32.WM_NCLBUTTONDOWN, Win32.HTCAPTION, 0)
                            End Sub)
                    End If

                Case "close-window"
                    ' Close still goes through OnClosing, so the exit prompt appears. Invoke waits
                    ' until the user answers it.
                    Invoke(Sub() Close())

                Case "maximize-window"
                    ' reto is assigned inside the lambda, and Invoke is synchronous, so it is set
                    ' before the response is built. state is the numeric enum value (Maximized =
                    ' 2) and desc is its name.
                    Invoke(
                        Sub()
                            WindowState = FormWindowState.Maximized

                            reto = New With {
                                .state = WindowState,
                                .desc = WindowState.ToString()
                            }
                        End Sub)
                Case "normalize-window"
                    Invoke(
                        Sub()
                            WindowState = FormWindowState.Normal

                            reto = New With {
                                .state = WindowState,
                                .desc = WindowState.ToString()
                            }
                        End Sub)
                Case "minimize-window"
                    Invoke(
                        Sub()
                            WindowState = FormWindowState.Minimized

                            reto = New With {
                                .state = WindowState,
                                .desc = WindowState.ToString()
                            }
                        End Sub)
                Case "border-window"
                    Invoke(
                        Sub()
                            m_browser.SuspendLayout()

                            ' A "border" of 1 turns the system frame on and restores the icon; any
                            ' other value removes it. The browser is then resized to the new
                            ' ClientSize because the frame change alters the client area.
                            If Utils.GetJsonValueFromKey(CType(out, JObject), "border", "") = 1 Then
                                FormBorderStyle = FormBorderStyle.Sizable

                                Icon = My.Resources.icon
                            Else
                                FormBorderStyle = FormBorderStyle.None
                            End If

                            m_browser.Size = ClientSize
                            m_browser.ResumeLayout()
                        End Sub)
                Case "open-url"
                    Dim result = Utils.GetJsonValueFromKey(CType(out, JObject), "url", "")

                    ' An empty url opens the output folder instead. Only http/https URLs or
                    ' existing directories are opened; anything else is ignored, and reto stays
                    ' Nothing.
                    If String.IsNullOrEmpty(result) Then
                        result = Config.OutputFolder
                    End If

                    If IsWebUrl(result) OrElse IO.Directory.Exists(result) Then
                        Utils.OpenFile(result)
                    End If
                Case "get-app-info"
                    reto = New With {
                        .app_info = CommInfo.AppInfo.ToDictionary(),
                        .url_info = CommInfo.UrlInfo.ToDictionary(True)
                    }
                Case "get-config"
                    Dim key = Utils.GetJsonValueFromKey(CType(out, JObject), "key", "")
                    ' Reads from the "Main" section and echoes the key back with its value.
                    Dim val = Config.GetAppConf(key, "", "Main")

                    reto = New With {
                        .key = key,
                        .value = val
                    }
                Case "set-config"
                    Dim key = Utils.GetJsonValueFromKey(CType(out, JObject), "key", "")
                    Dim val = Utils.GetJsonValueFromKey(CType(out, JObject), "value", "")
                    ' The write runs on the UI thread, and its return value is passed back to the
                    ' page as result.
                    Dim result = Invoke(Function() Config.SetAppConf(key, val, "Main"))

                    reto = New With {
                        .key = key,
                        .value = val,
                        .result = result
                    }

                Case "start-download"

                Case "submit-feedback"
                    Invoke(
                        Sub()
                            ' Both log files are attached before submission so they go out with
                            ' the feedback.
                            Feedback.AddLogFile(Config.LogFile, False)
                            Feedback.AddLogFile(Zenvitor.CommUtilities.Config.CommUtilitiesLogFile, False)
                            Feedback.SubmitFeedback()
                        End Sub
                    )
                Case "check-update"
                    Invoke(
                      Sub()
                          Updater.Check()
                      End Sub
                    )
                Case "browser-folder"
                    ' The folder dialog must run on the UI thread. On OK the chosen path is
                    ' returned; on cancel folder is Nothing, which the page receives as null.
                    Invoke(
                       Sub()
                           Dim path = Utils.GetJsonValueFromKey(CType(out, JObject), "folder", "")
                           Dim desc = Utils.GetJsonValueFromKey(CType(out, JObject), "description", "")

                           Dim fbd = New FolderBrowserDialog()

                           If Not String.IsNullOrEmpty(desc) Then
                               fbd.Description = desc
                           End If

                           If Not String.IsNullOrEmpty(path) Then
                               fbd.SelectedPath = path
                           End If

                           If fbd.ShowDialog() = DialogResult.OK Then
                               reto = New With {
                                    .folder = fbd.SelectedPath
                                }
                           Else
                               reto = New With {
                                    .folder = Nothing
                                }
                           End If
                           fbd.Dispose()
                       End Sub
                   )
                Case "web-debug"
                    ' Lets page code write lines into the app log with a "WebDebug: " prefix.
                    Dim msg = Utils.GetJsonValueFromKey(CType(out, JObject), "message", "")

                    Logger.Log.i("WebDebug: " & msg)
            End Select
            Return New With {
                .action = $"response-{action}",
                .data = reto
            }
        Catch ex As Exception
            Logger.Log.e(ex)
            Return Nothing
        End Try
    End Function

End Class
