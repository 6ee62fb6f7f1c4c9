' Stand-in for CefSharp, the embedded Chromium (Windows-only, not served): the handler interfaces
' and the types in their signatures, with only the members that the program uses.
Namespace CefSharp

    Public Interface IWebBrowser
    End Interface

    Public Interface IBrowser
        Sub Reload(Optional ignoreCache As Boolean = False)
        Sub ShowDevTools()
    End Interface

    Public Interface IFrame
    End Interface

    Public Interface IRequest
        Property Url As String
    End Interface

    Public Interface IResponse
    End Interface

    Public Interface IResponseFilter
    End Interface

    Public Interface ISslInfo
    End Interface

    Public Interface IRequestCallback
    End Interface

    Public Interface IAuthCallback
    End Interface

    Public Interface ISelectClientCertificateCallback
    End Interface

    Public Interface IRunContextMenuCallback
    End Interface

    Public Interface IContextMenuParams
        ReadOnly Property LinkUrl As String
        ReadOnly Property PageUrl As String
        ReadOnly Property UnfilteredLinkUrl As String
    End Interface

    Public Interface IMenuModel
        Sub Clear()
    End Interface

    Public Interface IFileDialogCallback
        Sub [Continue](selectedAcceptFilter As Integer, filePaths As List(Of String))
        Sub Cancel()
    End Interface

    Public Interface IDragData
        ReadOnly Property FileNames As IList(Of String)
    End Interface

    Public Class DraggableRegion
    End Class

    Public Class AddressChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class TitleChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class StatusMessageEventArgs
        Inherits EventArgs
    End Class

    Public Class ConsoleMessageEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' CefSharp also has ContinueAsync, for a handler that answers later through its callback; this
    ''' stub leaves it out, so a handler here can only continue or cancel at once.
    ''' </summary>
    Public Enum CefReturnValue
        Cancel = 0
        [Continue] = 1
    End Enum

    ''' <summary>
    ''' Only these three commands exist in this stub, and ChromiumWebBrowser here adds one menu item
    ''' per value on every right click, whatever was clicked; CefSharp's command list is far longer,
    ''' and Chromium picks the items by what was clicked.
    ''' </summary>
    Public Enum CefMenuCommand
        Reload = 102
        ReloadNoCache = 103
        Copy = 110
    End Enum

    Public Enum CefEventFlags
        None = 0
    End Enum

    Public Enum CefFileDialogMode
        Open = 0
        OpenMultiple = 1
        TypeMask = &HFF
    End Enum

    Public Enum DragOperationsMask As UInteger
        None = 0
    End Enum

    Public Enum CefTerminationStatus
        AbnormalTermination = 0
    End Enum

    Public Enum UrlRequestStatus
        Unknown = 0
    End Enum

    Public Enum WindowOpenDisposition
        Unknown = 0
    End Enum

    Public Enum CefErrorCode
        None = 0
    End Enum

    Public Interface IContextMenuHandler
        Sub OnBeforeContextMenu(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel)
        Function OnContextMenuCommand(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, commandId As CefMenuCommand, eventFlags As CefEventFlags) As Boolean
        Function RunContextMenu(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel, callback As IRunContextMenuCallback) As Boolean
        Sub OnContextMenuDismissed(chromiumWebBrowser As IWebBrowser, browser As IBrowser, frame As IFrame)
    End Interface

    Public Interface IDialogHandler
        Function OnFileDialog(browserControl As IWebBrowser, browser As IBrowser, mode As CefFileDialogMode, title As String, defaultFilePath As String, acceptFilters As List(Of String), selectedAcceptFilter As Integer, callback As IFileDialogCallback) As Boolean
    End Interface

    Public Interface IDragHandler
        Sub OnDraggableRegionsChanged(chromiumWebBrowser As IWebBrowser, browser As IBrowser, regions As IList(Of DraggableRegion))
        Function OnDragEnter(chromiumWebBrowser As IWebBrowser, browser As IBrowser, dragData As IDragData, mask As DragOperationsMask) As Boolean
    End Interface

    Public Interface IRequestHandler
        Sub OnPluginCrashed(browserControl As IWebBrowser, browser As IBrowser, pluginPath As String)
        Sub OnRenderProcessTerminated(browserControl As IWebBrowser, browser As IBrowser, status As CefTerminationStatus)
        Sub OnResourceRedirect(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse, ByRef newUrl As String)
        Sub OnRenderViewReady(browserControl As IWebBrowser, browser As IBrowser)
        Sub OnResourceLoadComplete(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse, status As UrlRequestStatus, receivedContentLength As Long)
        Function OnBeforeBrowse(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, isRedirect As Boolean) As Boolean
        Function OnOpenUrlFromTab(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, targetUrl As String, targetDisposition As WindowOpenDisposition, userGesture As Boolean) As Boolean
        Function OnCertificateError(browserControl As IWebBrowser, browser As IBrowser, errorCode As CefErrorCode, requestUrl As String, sslInfo As ISslInfo, callback As IRequestCallback) As Boolean
        Function OnSelectClientCertificate(browserControl As IWebBrowser, browser As IBrowser, isProxy As Boolean, host As String, port As Integer, certificates As System.Security.Cryptography.X509Certificates.X509Certificate2Collection, callback As ISelectClientCertificateCallback) As Boolean
        Function OnQuotaRequest(browserControl As IWebBrowser, browser As IBrowser, originUrl As String, newSize As Long, callback As IRequestCallback) As Boolean
        Function OnProtocolExecution(browserControl As IWebBrowser, browser As IBrowser, url As String) As Boolean
        Function OnBeforeResourceLoad(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, callback As IRequestCallback) As CefReturnValue
        Function GetAuthCredentials(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, isProxy As Boolean, host As String, port As Integer, realm As String, scheme As String, callback As IAuthCallback) As Boolean
        Function OnResourceResponse(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse) As Boolean
        Function GetResourceResponseFilter(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, request As IRequest, response As IResponse) As IResponseFilter
    End Interface

    Public Interface IDisplayHandler
        Sub OnAddressChanged(browserControl As IWebBrowser, addressChangedArgs As AddressChangedEventArgs)
        Sub OnTitleChanged(browserControl As IWebBrowser, titleChangedArgs As TitleChangedEventArgs)
        Sub OnFaviconUrlChange(browserControl As IWebBrowser, browser As IBrowser, urls As IList(Of String))
        Sub OnFullscreenModeChange(browserControl As IWebBrowser, browser As IBrowser, fullscreen As Boolean)
        Sub OnStatusMessage(browserControl As IWebBrowser, statusMessageArgs As StatusMessageEventArgs)
        Function OnAutoResize(browserControl As IWebBrowser, browser As IBrowser, newSize As Structs.Size) As Boolean
        Function OnTooltipChanged(browserControl As IWebBrowser, ByRef text As String) As Boolean
        Function OnConsoleMessage(browserControl As IWebBrowser, consoleMessageArgs As ConsoleMessageEventArgs) As Boolean
    End Interface
End Namespace

Namespace CefSharp.Structs
    Public Structure Size
        Public Width As Integer
        Public Height As Integer
    End Structure
End Namespace
