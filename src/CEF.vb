Imports CefSharp
Imports CefSharp.WinForms
Imports Zenvitor.CommUtilities

''' <summary>
''' Holds the CefSharp handler classes that connect the embedded browser to the application; each
''' handler takes its behaviour from a delegate passed in by the host.
''' </summary>
Public Class CEF
    ''' <summary>
    ''' Carries messages both ways between page script and the application: invokeApp answers calls
    ''' from the page, invokeJs pushes data into the page.
    ''' </summary>
    Public Class AppObject
        ''' <summary>
        ''' The callback may return any object; anything other than a String is turned into JSON
        ''' before it goes back to the page.
        ''' </summary>
        Delegate Function InvokeAppCallback(sender As AppObject, e As String) As Object
        Private m_callback As InvokeAppCallback = Nothing
        Private m_browser As ChromiumWebBrowser = Nothing
        Public Sub New(browser As ChromiumWebBrowser, callback As InvokeAppCallback)
            Me.m_browser = browser
            Me.m_callback = callback
        End Sub

        ''' <summary>
        ''' The page always gets a string back; with no callback set it gets an empty string.
        ''' </summary>
        Public Function invokeApp(obj As String) As String
            If Me.m_callback IsNot Nothing Then
                Dim ret = Me.m_callback(Me, obj)
                ' A String result is passed back as it is, not serialized again, so the page gets
                ' it without added JSON quotes.
                If TypeOf (ret) IsNot String Then
                    ret = Utils.SerializeObjectToJsonString(ret)
                End If
                Return ret.ToString()
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' A String argument is sent as it stands, and any other object is serialized to JSON
        ''' first.
        ''' </summary>
        Public Sub invokeJs(obj As Object)
            If TypeOf (obj) IsNot String Then
                obj = Utils.SerializeObjectToJsonString(obj)
            End If
            ' Only CR LF pairs are removed; a lone LF or CR stays in the text.
            obj = obj.ToString.Replace(vbCrLf, "")
            ' CefSharp builds a call to the page's global InvokeJs function with the text as a
            ' single string argument, and does not wait for it to run.
            Me.m_browser.ExecuteScriptAsync("InvokeJs", obj)

        End Sub
    End Class

    ''' <summary>
    ''' Empties every context menu before it is shown, and still runs a few commands if they arrive.
    ''' </summary>
    Public Class MenuHandler
        Implements IContextMenuHandler

        Public Sub New()


        End Sub

        ''' <summary>
        ''' Called before a context menu is displayed. You can modify the
        ''' <see cref="T:CefSharp.IMenuModel"/> to change the menu items or cancel the context menu by
        ''' clearing all the items in the IMenuModel.
        ''' </summary>
        ''' <param name="chromiumWebBrowser">the ChromiumWebBrowser control</param>
        ''' <param name="browser">the browser object</param>
        ''' <param name="frame">the frame object</param>
        ''' <param name="parameters">parameters are passed to this method.</param>
        ''' <param name="model">model can be passed (if you want to edit it) or null if you want to cancel/change the contextual menu</param>
        Public Sub OnBeforeContextMenu(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel) Implements IContextMenuHandler.OnBeforeContextMenu
            Try
                ' Clearing the model cancels the menu, as the summary above states. Any exception
                ' is swallowed so a menu failure never reaches the browser.
                model.Clear()

            Catch ex As Exception

            End Try
            Return
        End Sub

        ''' <summary>
        ''' Called to execute a command selected from the context menu. Return True
        ''' if the command was handled or False for the default implementation.  See
        ''' cef_menu_id_t for the command ids that have default implementations. All
        ''' user-defined command ids should be between MENU_ID_USER_FIRST and
        ''' MENU_ID_USER_LAST.
        ''' </summary>
        ''' <param name="chromiumWebBrowser">the ChromiumWebBrowser control</param>
        ''' <param name="browser">the browser object</param>
        ''' <param name="frame">the frame object</param>
        ''' <param name="parameters">parameters are passed to this method.</param>
        ''' <param name="commandId">commandId the command id</param>
        ''' <param name="eventFlags">eventFlags are passed to this method.</param>
        ''' <returns>To cancel the display of the default context menu return true.</returns>
        Public Function OnContextMenuCommand(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, commandId As CefMenuCommand, eventFlags As CefEventFlags) As Boolean Implements IContextMenuHandler.OnContextMenuCommand
            ' An exception in any branch is swallowed, and the method still returns False.
            Try
                Select Case commandId
                    Case CefMenuCommand.Reload ' Reload the page.
                        browser.Reload()
                    Case CefMenuCommand.ReloadNoCache ' Reload the page ignoring any cached data.
                        browser.Reload(True)
                    Case CefMenuCommand.Copy
                        ' Clipboard.SetText throws on a null or empty string and when another
                        ' process holds the clipboard. This inner Catch keeps those cases local to
                        ' the Copy command.
                        Try
                            ' Order of preference is LinkUrl, then PageUrl, then UnfilteredLinkUrl
                            ' as the fallback when both are empty.
                            Dim url As String = parameters.UnfilteredLinkUrl
                            If Not String.IsNullOrEmpty(parameters.LinkUrl) Then
                                url = parameters.LinkUrl
                            ElseIf Not String.IsNullOrEmpty(parameters.PageUrl) Then
                                url = parameters.PageUrl
                            End If
                            Clipboard.SetText(url)
                        Catch ex As Exception

                        End Try

                    ' 26500 and the ids 200 and 201 below are matched as raw numbers, not as
                    ' CefMenuCommand members.
                    Case 26500
                        browser.ShowDevTools()
                    Case 200 '生成日志报告
                        Utils.OpenFile(Config.LogFile)
                    Case 201 '打开数据目录
                        Utils.OpenFile(Zenvitor.CommUtilities.Config.UserAppDataPath)
                End Select
            Catch ex As Exception

            End Try

            ' False is returned for every command, including those handled above, so CEF's default
            ' handling for the id is not suppressed.
            Return False
        End Function

        ''' <summary>
        ''' Called to allow the client to fully handle the context menu.  If this
        ''' method is implemented the client should also implement RunContextMenu
        ''' to handle disposition of the context menu callback.
        ''' </summary>
        ''' <param name="chromiumWebBrowser">the ChromiumWebBrowser control</param>
        ''' <param name="browser">the browser object</param>
        ''' <param name="frame">the frame object</param>
        ''' <param name="parameters">parameters are passed to this method.</param>
        ''' <param name="model">model is passed to this method..</param>
        ''' <param name="callback">callback the callback, method is passed a Yes/No continue value. True to continue displaying
        ''' the context menu, or false to cancel the context menu.</param>
        ''' <returns>If this method returns true the client should also implement 
        ''' RunContextMenu. If this method returns false the your method implementation will not be called
        ''' and the default display context menu will be used.</returns>
        Public Function RunContextMenu(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel, callback As IRunContextMenuCallback) As Boolean Implements IContextMenuHandler.RunContextMenu
            ' False leaves display to CEF, which shows the model already emptied in
            ' OnBeforeContextMenu.
            Return False
        End Function

        ''' <summary>
        ''' Called to notify the client that the context menu has been dismissed.
        ''' </summary>
        ''' <param name="chromiumWebBrowser">the ChromiumWebBrowser control</param>
        ''' <param name="browser">the browser object</param>
        ''' <param name="frame">the frame object</param>
        ''' <remarks>Currently only works when <see cref="M:CefSharp.IContextMenuHandler.RunContextMenu(CefSharp.IWebBrowser,CefSharp.IBrowser,CefSharp.IFrame,CefSharp.IContextMenuParams,CefSharp.IMenuModel,CefSharp.IRunContextMenuCallback)"/> returns true.</remarks>
        Public Sub OnContextMenuDismissed(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame) Implements IContextMenuHandler.OnContextMenuDismissed

        End Sub
    End Class


    ''' <summary>
    ''' Replaces CEF's file chooser with one the host supplies through FileDialogCallback.
    ''' </summary>
    Public Class DialogHandler
        Implements IDialogHandler
        ''' <summary>
        ''' Receives CEF's accept filters unchanged and the multiselect flag, and returns the chosen
        ''' paths. Nothing or an empty list means cancel.
        ''' </summary>
        Delegate Function FileDialogCallback(acceptFilters As System.Collections.Generic.List(Of String), multiselect As Boolean) As System.Collections.Generic.List(Of String)
        Private m_callback As FileDialogCallback = Nothing
        ''' <summary>
        ''' The callback must not be Nothing; OnFileDialog calls it without a check.
        ''' </summary>
        Public Sub New(callback As FileDialogCallback)
            m_callback = callback
        End Sub

        ''' <summary>
        ''' Called to run a file chooser dialog. <paramref name="acceptFilters" /> is a
        ''' list of allowed file extensions, e.g.: 
        ''' <code>new List&lt;string&gt;() { ".png", ".gif", ".jpg" }</code>.<br/> - Return
        ''' true and execute the callback with the selected file path(s) to choose
        ''' these files or return true and leave the callback unexecuted to cancel
        ''' the dialog. - Otherwise, return false to use the default dialog
        ''' implementation.
        ''' </summary>
        Public Function OnFileDialog(browserControl As IWebBrowser, browser As IBrowser, mode As CefSharp.CefFileDialogMode, title As String, defaultFilePath As String, acceptFilters As System.Collections.Generic.List(Of String), selectedAcceptFilter As Integer, callback As IFileDialogCallback) As Boolean Implements IDialogHandler.OnFileDialog
            ' Only the mode's type bits count, not its flags, so multiselect is True for OpenMultiple alone.
            Dim selectFiles = m_callback(acceptFilters, (mode And CefSharp.CefFileDialogMode.TypeMask) = CefSharp.CefFileDialogMode.OpenMultiple)
            ' Files are passed on only when at least one path came back; Nothing and an empty list
            ' both cancel.
            If selectFiles IsNot Nothing AndAlso selectFiles.Count > 0 Then
                ' The filter index CEF supplied is handed back unchanged.
                callback.Continue(selectedAcceptFilter, selectFiles)
            Else
                callback.Cancel()
            End If
            ' Always True, so CEF's own dialog is never shown, whether files were chosen or not.
            Return True
        End Function
    End Class


    ''' <summary>
    ''' Lets the host decide whether files dragged in from outside may be dropped on the page.
    ''' </summary>
    Public Class DragDropHandler
        Implements IDragHandler
        ''' <summary>
        ''' Returning True cancels the drag; the list is the dragged file names as CEF reports them.
        ''' </summary>
        Delegate Function DragDropCallback(dropFiles As IList(Of String)) As Boolean
        Private m_callback As DragDropCallback = Nothing
        Public Sub New(callback As DragDropCallback)
            m_callback = callback
        End Sub

        ''' <summary>
        ''' Called when the list of regions in which drag events should be handled changes. 
        ''' </summary>
        ''' <param name="chromiumWebBrowser">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="regions">The <see cref="T:CefSharp.DraggableRegion">DraggableRegion</see> array that defines the areas in which drag events should be handled. Note that this list of regions may change at any time.
        ''' For example, because the associated DOM may have mutated for some reason. Finally, this list may  be `nil`.</param>
        Public Sub OnDraggableRegionsChanged(chromiumWebBrowser As IWebBrowser, browser As IBrowser, regions As IList(Of DraggableRegion)) Implements IDragHandler.OnDraggableRegionsChanged

        End Sub

        ''' <summary>
        ''' Called when an external drag event enters the browser window.
        ''' </summary>
        ''' <param name="chromiumWebBrowser">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="dragData">The <see cref="dragData"/> drag data guaranteed to be non-null.
        ''' Its lifetime is scoped to this method; do not store the reference.</param>
        ''' <param name="mask">The mask of allowed operations.</param>
        ''' <returns>To cancel the drag event, return true</returns>
        Public Function OnDragEnter(chromiumWebBrowser As IWebBrowser, browser As IBrowser, dragData As IDragData, mask As DragOperationsMask) As Boolean Implements IDragHandler.OnDragEnter
            ' Only a mask exactly equal to 19 reaches the callback. Any other combination, or no
            ' callback, returns False and the drag goes on.
            If CUInt(mask) = 19 AndAlso m_callback IsNot Nothing Then
                ' FileNames is read here and not kept, since dragData is valid only during this
                ' call.
                Return m_callback(dragData.FileNames)
            Else
                Return False
            End If
        End Function
    End Class


    ''' <summary>
    ''' Allows navigation and resource loads, refuses URLs meant for a new tab or window, and leaves
    ''' per-request filtering to an optional delegate.
    ''' </summary>
    Public Class RequestHandler
        Implements IRequestHandler
        ''' <summary>
        ''' Runs on the CEF IO thread, not the UI thread, so it must not touch Windows Forms
        ''' controls directly.
        ''' </summary>
        Public Delegate Function DelegateBeforeResourceLoadCallback(request As CefSharp.IRequest) As CefSharp.CefReturnValue
        Public Property BeforeResourceLoadCallback() As DelegateBeforeResourceLoadCallback
        Public Sub New()
            ' With no delegate, every resource load continues.
            BeforeResourceLoadCallback = Nothing
        End Sub

        ''' <summary>
        ''' Called on the browser process UI thread when a plugin has crashed.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="pluginPath">The path of the crashed plugin.</param>
        Public Sub OnPluginCrashed(browserControl As IWebBrowser, browser As IBrowser, pluginPath As String) Implements IRequestHandler.OnPluginCrashed

        End Sub


        ''' <summary>
        ''' Called on the browser process UI thread when a render view process
        ''' terminates abnormally.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="status">This can be used to decide whether or not to reload the page.</param>
        Public Sub OnRenderProcessTerminated(browserControl As IWebBrowser, browser As IBrowser, status As CefTerminationStatus) Implements IRequestHandler.OnRenderProcessTerminated

        End Sub

        ''' <summary>
        ''' Called on the IO thread before a resource is navigated or redirected.
        ''' The <paramref name="request" /> object cannot be modified in this callback.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The request object - cannot be modified in this callback.</param>
        ''' <param name="response">The response object - cannot be modified in this callback.</param>
        ''' <param name="newUrl">The new URL can be changed if desired by setting it.</param>
        Public Sub OnResourceRedirect(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse, ByRef newUrl As String) Implements IRequestHandler.OnResourceRedirect

        End Sub

        ''' <summary>
        ''' Called on the UI thread when the render view associated with
        ''' <paramref name="browser" /> is ready to receive/handle IPC messages in the render
        ''' process.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        Public Sub OnRenderViewReady(browserControl As IWebBrowser, browser As IBrowser) Implements IRequestHandler.OnRenderViewReady

        End Sub


        ''' <summary>
        ''' Notifies the client that the resource load is complete.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The request object - cannot be modified in this callback.</param>
        ''' <param name="response">The response object - cannot be modified in this callback.</param>
        ''' <param name="status">Indicates the loadK was successful.</param>
        ''' <param name="receivedContentLength">is the number of response bytes actually read.</param>
        Public Sub OnResourceLoadComplete(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse, status As UrlRequestStatus, receivedContentLength As Long) Implements IRequestHandler.OnResourceLoadComplete

        End Sub


        ''' <summary>
        ''' Called on the CEF IO thread before a navigation. 
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The Request guaranteed to be non-null.</param>
        ''' <param name="isRedirect">Indicates whether the navigation is a redirect</param>
        ''' <returns>true to cancel the navigation or false to allow it.</returns>
        ''' <remarks>
        ''' WARNING: This method may be called on multiple threads.
        ''' </remarks>
        Public Function OnBeforeBrowse(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, isRedirect As Boolean) As Boolean Implements IRequestHandler.OnBeforeBrowse
            ' Every navigation, including redirects, is allowed.
            Return False
        End Function

        ''' <summary>
        ''' Called on the UI thread before OnBeforeBrowse in certain limited cases
        ''' where navigating a new or different browser might be desirable. This
        ''' includes user-initiated navigation that might open in a special way (e.g.
        ''' links clicked via middle-click or ctrl + left-click) and certain types of
        ''' cross-origin navigation initiated from the renderer process (e.g.
        ''' navigating the top-level frame to/from a file URL).
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="targetUrl">Target url.</param>
        ''' <param name="targetDisposition">Target disposition for the navigation.</param>
        ''' <param name="userGesture">Whether the navigation was initiated via a user gesture (e.g. clicking a link) or not.</param>
        ''' <returns>True to cancel the navigation or false to allow it.</returns>
        Public Function OnOpenUrlFromTab(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, targetUrl As String, targetDisposition As WindowOpenDisposition, userGesture As Boolean) As Boolean Implements IRequestHandler.OnOpenUrlFromTab
            ' True cancels the navigation, so links that ask for a new tab or window
            ' (middle-click, ctrl + click) do not open.
            Return True
        End Function
        ''' <summary>
        ''' Called on the IO thread before browser issues certificate error.
        ''' Return false to cancel the request immediately, or true to handle it through the callback.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="errorCode">The error code.</param>
        ''' <param name="requestUrl">Contains the resource url.</param>
        ''' <param name="sslInfo">Contains the ssl information.</param>
        ''' <param name="callback">For cancel try call <see cref="M:CefSharp.IRequestCallback.Continue(System.Int32,CefSharp.CefErrorCode)"/> synchronously with false.</param>
        ''' <returns>True to continue with Continue.  If you return false, do not modify callback and CEF will cancel the load.</returns>
        Public Function OnCertificateError(browserControl As IWebBrowser, browser As IBrowser, errorCode As CefErrorCode, requestUrl As String, sslInfo As ISslInfo, callback As IRequestCallback) As Boolean Implements IRequestHandler.OnCertificateError
            Return True
        End Function

        ''' <summary>
        ''' Called to retrieve a <see cref="T:System.Security.Cryptography.X509Certificates.X509Certificate2"/> to use for client
        ''' certificate authentication. Return false for the default behavior.  Return
        ''' true and execute <paramref name="callback">callback</paramref> either in this method
        ''' or asynchronously with the selected certificate.  
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="host">Is the hostname of the SSL client certificate list</param>
        ''' <param name="port">Is the port number and <paramref name="certificates">certificates</paramref> contains the list of certificates. </param>
        ''' <param name="callback">the callback used to select a certificate. When this object is destroyed if you haven't
        ''' made a choice yet the first certificate will be selected.
        ''' </param>
        ''' <returns>true to continue, false to cancel the request</returns>
        Public Function OnSelectClientCertificate(browserControl As IWebBrowser, browser As IBrowser, isProxy As Boolean, host As String, port As Integer, certificates As System.Security.Cryptography.X509Certificates.X509Certificate2Collection, callback As ISelectClientCertificateCallback) As Boolean Implements IRequestHandler.OnSelectClientCertificate
            Return True
        End Function


        ''' <summary>
        ''' Called when JavaScript requests a specific storage quota size. Execute the
        ''' <paramref name="callback"/> to continue processing the request.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="originUrl">is the origin URL of the page making the request, and <paramref name="newSize">newSize</paramref>
        ''' is the requested quota size in bytes.</param>
        ''' <param name="callback">indicates whether to grant the request and the new size value. </param>
        ''' <returns>true to handle the request through the callback,
        ''' or false to cancel it.</returns>
        Public Function OnQuotaRequest(browserControl As IWebBrowser, browser As IBrowser, originUrl As String, newSize As Long, callback As IRequestCallback) As Boolean Implements IRequestHandler.OnQuotaRequest
            Return True
        End Function


        Public Function OnProtocolExecution(browserControl As IWebBrowser, browser As IBrowser, url As String) As Boolean Implements IRequestHandler.OnProtocolExecution
            Return False
        End Function


        ''' <summary>
        ''' Called on the CEF IO thread when a resource load is initiated. The
        ''' <paramref name="request">Request parameter</paramref> object cannot not be modified in
        ''' this callback.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The request object - cannot be modified in this callback</param>
        ''' <returns>Return value determines if the response is filtered <see cref="T:CefSharp.CefReturnValue"/></returns>
        Public Function OnBeforeResourceLoad(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, callback As IRequestCallback) As CefReturnValue Implements IRequestHandler.OnBeforeResourceLoad
            ' The delegate's return value is handed to CEF as it is, so it alone decides whether
            ' the load goes on.
            If Me.BeforeResourceLoadCallback IsNot Nothing Then
                Return Me.BeforeResourceLoadCallback(request)
            Else
                Return CefReturnValue.[Continue]
            End If
        End Function

        ''' <summary>
        ''' Called on the CEF IO thread when the browser needs credentials from the user.
        ''' There is no return value.  Execute the <paramref name="callback">callback</paramref> either in this method
        ''' or asynchronously to provide authentication credentials.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="isProxy">Indicates whether the <paramref name="host">host</paramref> is a proxy server.</param>
        ''' <param name="host">Host.</param>
        ''' <param name="port">Port number.</param>
        ''' <param name="realm">Sets the <paramref name="realm">realm</paramref>.</param>
        ''' <param name="scheme">The scheme parameter will be empty if the source of the request
        ''' was a sub-request of the main document(e.g. an IMG, or AUDIO tag)</param>
        ''' <param name="callback">Callback interface used for asynchronous continuation of authentication requests.</param>
        ''' <returns>true to continue the request and call <see cref="M:CefSharp.IAuthCallback.Continue(System.String,System.String)"/> either in this method or at a later
        ''' time when the authentication information is available. Return false to
        ''' cancel the request immediately.</returns>
        Public Function GetAuthCredentials(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, isProxy As Boolean, host As String, port As Integer, realm As String, scheme As String, callback As IAuthCallback) As Boolean Implements IRequestHandler.GetAuthCredentials
            Return True
        End Function

        ''' <summary>
        ''' Called on the CEF IO thread when a resource response is received.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The request object.</param>
        ''' <param name="response">The response object - cannot be modified in this callback.</param>
        ''' <returns>true to restart the request, false to continue it</returns>
        Public Function OnResourceResponse(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse) As Boolean Implements IRequestHandler.OnResourceResponse
            ' False lets every response continue without a restart.
            Return False
        End Function

        ''' <summary>
        ''' Called on the IO thread before a resource response is returned. The
        ''' <paramref name="request">request object</paramref> cannot be modified in this callback.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="frame">The frame guaranteed to be non-null.</param>
        ''' <param name="request">The request object - cannot be modified in this callback/</param>
        ''' <param name="response">The response object.</param>
        Public Function GetResourceResponseFilter(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse) As IResponseFilter Implements IRequestHandler.GetResourceResponseFilter
            ' Nothing means no response is filtered.
            Return Nothing
        End Function
    End Class


    ''' <summary>
    ''' Takes over display notifications. Tooltips and console output are reported as handled here
    ''' and so are not shown by CEF.
    ''' </summary>
    Public Class DisplayHandler
        Implements IDisplayHandler
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Called when a frame's address has changed.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="addressChangedArgs">The new address</param>
        Public Sub OnAddressChanged(browserControl As IWebBrowser, addressChangedArgs As AddressChangedEventArgs) Implements IDisplayHandler.OnAddressChanged

        End Sub

        ''' <summary>
        ''' Called when the page title changes.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="titleChangedArgs">The title</param>
        ''' <remarks>Title is a property the ChromiumWebBrowser controls exposes.
        ''' If you do not handle this method then the Title Property will NOT be
        ''' set on the ChromiumWebBrowser control.</remarks>
        Public Sub OnTitleChanged(browserControl As IWebBrowser, titleChangedArgs As TitleChangedEventArgs) Implements IDisplayHandler.OnTitleChanged
        End Sub

        ''' <summary>
        ''' Called when the page icon changes.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="urls">The array of URLs.</param>
        Public Sub OnFaviconUrlChange(browserControl As IWebBrowser, browser As IBrowser, urls As IList(Of String)) Implements IDisplayHandler.OnFaviconUrlChange

        End Sub


        ''' <summary>
        ''' Called when web content in the page has toggled fullscreen mode. If <paramref name="fullscreen" /> is true,
        ''' the content will automatically be sized to fill the browser content area. If <paramref name="fullscreen" />
        ''' is false, the content will automatically
        ''' return to its original size and position.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        Public Sub OnFullscreenModeChange(browserControl As IWebBrowser, browser As IBrowser, fullscreen As Boolean) Implements IDisplayHandler.OnFullscreenModeChange

        End Sub


        ''' <summary>
        ''' Called when the browser has a status message.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="statusMessageArgs">The status message</param>
        ''' <remarks>Status message is an property the ChromiumWebBrowser controls exposes.
        ''' If you do not handle this method then the StatusMessage Property will NOT be
        ''' set on the ChromiumWebBrowser control.</remarks>
        Public Sub OnStatusMessage(browserControl As IWebBrowser, statusMessageArgs As StatusMessageEventArgs) Implements IDisplayHandler.OnStatusMessage

        End Sub

        ''' <summary>
        ''' Called when auto-resize is enabled and the contents have auto-resized.
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="browser">The browser guaranteed to be non-null.</param>
        ''' <param name="newSize">The size.</param>
        Public Function OnAutoResize(browserControl As IWebBrowser, browser As IBrowser, newSize As Structs.Size) As Boolean Implements IDisplayHandler.OnAutoResize
            Return True
        End Function

        ''' <summary>
        ''' Called when the browser wants to show or hide the tooltip. 
        ''' </summary>
        ''' <param name="browserControl">The ChromiumWebBrowser control</param>
        ''' <param name="text">is the text to show and windowWillOpen `true` indicates that the
        ''' tooltip window will be created.</param>
        ''' <returns>To handle the display of the tooltip yourself return true otherwise
        ''' return false to allow CEF to display the tooltip.</returns>
        Public Function OnTooltipChanged(browserControl As IWebBrowser, ByRef text As String) As Boolean Implements IDisplayHandler.OnTooltipChanged

            ' True tells CEF the tooltip is handled here, and since nothing is drawn, no tooltip
            ' appears.
            Return True
        End Function

        ''' <summary>
        ''' Called to display a console message. Return True to stop the message from
        ''' being output to the console.
        ''' <note type="note">Return false to allow CefSharp to log to the event to the Debug Console instead.</note>
        ''' </summary>
        ''' <param name="browserControl">the ChromiumWebBrowser instance.</param>
        ''' <param name="consoleMessageArgs">The <see cref="T:CefSharp.ConsoleMessageEventArgs"/> instance</param>
        ''' <returns>To cancel the display of the console message return true otherwise
        ''' return false to allow CEF to display the console message.</returns>
        Public Function OnConsoleMessage(browserControl As IWebBrowser, consoleMessageArgs As ConsoleMessageEventArgs) As Boolean Implements IDisplayHandler.OnConsoleMessage
            ' True keeps page console messages out of the Debug Console.
            Return True
        End Function
    End Class
End Class
