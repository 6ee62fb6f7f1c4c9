' Stand-in for CefSharp's ChromiumWebBrowser. Nothing is fetched or drawn: one line of text stands
' in for the page. A URL entered there goes through RequestHandler.OnBeforeResourceLoad as a
' resource request; a line such as AppObject.invokeApp('text') calls the bound object's method as
' page script would. Below the line stand the current address and the last answer or script call.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace CefSharp.WinForms

    Public Class ChromiumWebBrowser
        Inherits Control
        Implements IWebBrowser, IBrowser

        Private ReadOnly m_objects As New Dictionary(Of String, Object)
        Private ReadOnly m_line As New TextBox With {.Name = "line", .Dock = DockStyle.Top}
        Private ReadOnly m_address As New Label With {.Name = "address", .Dock = DockStyle.Top, .Height = 30, .UseMnemonic = False}
        Private ReadOnly m_output As New Label With {.Name = "output", .Dock = DockStyle.Fill, .UseMnemonic = False}
        Private m_start As String

        Public Property MenuHandler As IContextMenuHandler
        Public Property RequestHandler As IRequestHandler

        Public ReadOnly Property Address As String
            Get
                Return m_address.Text
            End Get
        End Property

        Public Sub New(address As String)
            m_start = address
            Dock = DockStyle.Fill
            Controls.AddRange({m_output, m_address, m_line})
            AddHandler m_line.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then EnterLine(m_line.Text)
            AddHandler m_output.MouseUp, AddressOf OnPageMouseUp
        End Sub

        ''' <summary>
        ''' The browser loads its start address once its window is made.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If m_start IsNot Nothing Then Load(m_start)
            m_start = Nothing
        End Sub

        ''' <summary>
        ''' What a person types in place of the page: a bound object's method call or an address.
        ''' As in CefSharp, the method runs on a thread of its own while the window goes on; its
        ''' answer is shown when it comes, and the task that is given back ends then.
        ''' </summary>
        Public Function EnterLine(line As String) As Threading.Tasks.Task
            Dim script = Regex.Match(line.Trim(), "^(\w+)\.(\w+)\('(.*)'\)$")
            Try
                If script.Success Then
                    Dim obj = m_objects(script.Groups(1).Value)
                    Dim method = obj.GetType().GetMethod(script.Groups(2).Value, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                    Return Threading.Tasks.Task.Run(
                        Sub()
                            Dim answer As String
                            Try
                                answer = CStr(method.Invoke(obj, {script.Groups(3).Value}))
                                If method.ReturnType Is GetType(Void) Then Return
                            Catch ex As Exception
                                answer = ex.GetBaseException().Message
                            End Try
                            Invoke(Sub() m_output.Text = answer)
                        End Sub)
                Else
                    Load(line.Trim())
                End If
            Catch ex As Exception
                m_output.Text = ex.GetBaseException().Message
            End Try
            Return Threading.Tasks.Task.CompletedTask
        End Function

        ''' <summary>
        ''' A resource request: the handler may change the request's Url; Continue makes it the
        ''' current address, Cancel leaves the address as it was.
        ''' </summary>
        Public Sub Load(url As String)
            Dim request As IRequest = New Request With {.Url = url}
            If RequestHandler Is Nothing OrElse
               RequestHandler.OnBeforeResourceLoad(Me, Me, Nothing, request, Nothing) = CefReturnValue.Continue Then
                m_address.Text = request.Url
            End If
        End Sub

        Public Sub RegisterJsObject(name As String, objectToBind As Object)
            m_objects(name) = objectToBind
        End Sub

        Public Sub ExecuteScriptAsync(methodName As String, ParamArray args As Object())
            Dim quoted = args.Select(Function(a) """" & a.ToString().Replace("\", "\\").Replace("""", "\""") & """")
            Dim text = $"{methodName}({String.Join(", ", quoted)})"
            If InvokeRequired Then Invoke(Sub() m_output.Text = text) Else m_output.Text = text
        End Sub

        Public Sub Reload(Optional ignoreCache As Boolean = False) Implements IBrowser.Reload
            Load(Address)
        End Sub

        Public Sub ShowDevTools() Implements IBrowser.ShowDevTools
            m_output.Text = "DevTools: " & Address
        End Sub

        ''' <summary>
        ''' A right click builds the page's context menu, which MenuHandler may change or empty
        ''' before it is shown; a chosen command goes to MenuHandler.
        ''' </summary>
        Private Sub OnPageMouseUp(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Right Then Return
            Dim params As New ContextMenuParams With {.PageUrl = Address}
            Dim menu As New MenuModel
            For Each command As CefMenuCommand In [Enum].GetValues(GetType(CefMenuCommand))
                Dim item = menu.Items.Add(command.ToString())
                AddHandler item.Click, Sub() MenuHandler?.OnContextMenuCommand(Me, Me, Nothing, params, command, CefEventFlags.None)
            Next
            MenuHandler?.OnBeforeContextMenu(Me, Me, Nothing, params, menu)
            If menu.Items.Count > 0 Then menu.Show(m_output, e.Location)
        End Sub

        Private Class Request
            Implements IRequest
            Public Property Url As String Implements IRequest.Url
        End Class

        Private Class ContextMenuParams
            Implements IContextMenuParams
            Public ReadOnly Property LinkUrl As String = "" Implements IContextMenuParams.LinkUrl
            Public Property PageUrl As String Implements IContextMenuParams.PageUrl
            Public ReadOnly Property UnfilteredLinkUrl As String = "" Implements IContextMenuParams.UnfilteredLinkUrl
        End Class

        Private Class MenuModel
            Inherits ContextMenuStrip
            Implements IMenuModel
            Public Sub Clear() Implements IMenuModel.Clear
                Items.Clear()
            End Sub
        End Class
    End Class
End Namespace
