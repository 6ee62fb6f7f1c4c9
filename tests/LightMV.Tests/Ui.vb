Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports CefSharp.WinForms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's windows on one thread with its own message loop, as the program does, with
''' settings, log and downloads in a temporary folder, and a small HTTP server on 127.0.0.1.
''' </summary>
Public Module Ui
    Public ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "lightmv-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Output As String = IO.Path.Combine(Root, "out")
    ''' <summary>The addresses handed to the system's opener, as the fake xdg-open records them.</summary>
    Public ReadOnly OpenedLog As String = IO.Path.Combine(Root, "opened.txt")
    Public Server As String
    Private m_host As Control
    Private ReadOnly m_pages As New Dictionary(Of String, Byte())

    Public Sub Start()
        If m_host IsNot Nothing Then Return
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Root)
        Control.CheckForIllegalCrossThreadCalls = True
        IO.Directory.CreateDirectory(Output)
        IO.File.WriteAllText(IO.Path.Combine(Root, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & OpenedLog & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(Root, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Root & ":" & Environment.GetEnvironmentVariable("PATH"))
        Zenvitor.CommUtilities.Utils.INI.WriteINI("Main", "OutputFolder", Output, Config.AppConfigFile)

        ' Paused downloads of earlier tests may still hold connections to the test server.
        ServicePointManager.DefaultConnectionLimit = 100
        Dim listener As New HttpListener
        Dim port = New Random().Next(20000, 60000)
        Server = $"http://127.0.0.1:{port}/"
        listener.Prefixes.Add(Server)
        listener.Start()
        Dim serve = New Thread(
            Sub()
                While True
                    Dim context = listener.GetContext()
                    ThreadPool.QueueUserWorkItem(Sub() Respond(context))
                End While
            End Sub) With {.IsBackground = True}
        serve.Start()

        Dim ready As New ManualResetEvent(False)
        Dim ui = New Thread(
            Sub()
                m_host = New Control()
                Dim handle = m_host.Handle
                ready.Set()
                Application.Run()
            End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ready.WaitOne()
    End Sub

    Private Sub Respond(context As HttpListenerContext)
        Dim body As Byte() = Nothing
        Dim path = context.Request.Url.AbsolutePath
        context.Response.StatusCode = If(m_pages.TryGetValue(path, body), 200, 404)
        Try
            context.Response.ContentLength64 = If(body, {}).Length
            ' A page under /slow/ comes a kilobyte at a time, so that its download can be paused.
            For i = 0 To If(body, {}).Length - 1 Step 1024
                context.Response.OutputStream.Write(body, i, Math.Min(1024, body.Length - i))
                If path.StartsWith("/slow/") Then Thread.Sleep(100)
            Next
            context.Response.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Serves body at path on the test server, and gives its address.</summary>
    Public Function Serve(path As String, body As Object) As String
        m_pages(path) = If(TypeOf body Is String, Text.Encoding.UTF8.GetBytes(CStr(body)), CType(body, Byte()))
        Return Server & path.TrimStart("/"c)
    End Function

    Public Function Run(Of T)(f As Func(Of T)) As T
        Return CType(m_host.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        m_host.Invoke(a)
    End Sub

    Public Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim until = Now.AddSeconds(20)
        While Now < until
            If Run(condition) Then Return True
            Thread.Sleep(50)
        End While
        Return False
    End Function

    ''' <summary>What was handed to the system's opener since the last call.</summary>
    Public Function Opened() As String
        WaitFor(Function() IO.File.Exists(OpenedLog))
        Thread.Sleep(300)
        Dim text = IO.File.ReadAllText(OpenedLog)
        IO.File.Delete(OpenedLog)
        Return text
    End Function

    ''' <summary>Makes and shows the main window, as the program starts.</summary>
    Public Function StartMain() As frmMain
        Return Run(Function()
                       Dim main = New frmMain()
                       main.Show()
                       Return main
                   End Function)
    End Function

    Public Function Browser(main As frmMain) As ChromiumWebBrowser
        Return Run(Function() main.Controls.OfType(Of ChromiumWebBrowser).Single())
    End Function

    ''' <summary>Types a line into the browser stand-in, in place of the page, and gives what it shows.</summary>
    Public Function Enter(main As frmMain, line As String) As String
        Dim b = Browser(main)
        Run(Function() b.EnterLine(line)).Wait()
        Return Run(Function() b.Controls("output").Text)
    End Function

    Public Function Address(main As frmMain) As String
        Dim b = Browser(main)
        Return Run(Function() b.Address)
    End Function

    ''' <summary>Calls AppObject.invokeApp as the page does, without waiting for the answer.</summary>
    Public Sub EnterLater(main As frmMain, line As String)
        Dim b = Browser(main)
        m_host.BeginInvoke(Sub() b.EnterLine(line))
    End Sub

    ''' <summary>
    ''' Waits for the dialog or message box that a job opens, presses the button of that text, and
    ''' gives the box's message.
    ''' </summary>
    Public Function Answer(button As String) As String
        Dim message As String = Nothing
        Assert.True(WaitFor(
            Function()
                Dim found = (From box In Application.OpenForms.Cast(Of Form)() Where box.Modal AndAlso box.Visible
                             From c In box.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control).Concat({c}))
                             Where TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button
                             Select box, c).FirstOrDefault()
                If found Is Nothing Then Return False
                message = CStr(found.box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(found.box))
                CType(found.c, Button).PerformClick()
                Return True
            End Function), "no dialog with " & button)
        Return message
    End Function

    ''' <summary>Ends the program: its main window and the download list that it owns.</summary>
    Public Sub Close(main As frmMain)
        Run(Sub()
                main.Dispose()
                frmDownloadManager.Instance.Dispose()
            End Sub)
    End Sub
End Module
