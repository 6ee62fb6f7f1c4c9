Imports CefSharp

''' <summary>What CEF would hand to the handlers.</summary>
Public Class FileDialogCallback
    Implements IFileDialogCallback
    ''' <summary>
    ''' Holds the last call as "filter:paths", so Continue with filter 2 and {"/a.mp4"} gives
    ''' "2:/a.mp4", or "cancel" after Cancel; it stays Nothing until either is called.
    ''' </summary>
    Public Answer As String

    Public Sub [Continue](selectedAcceptFilter As Integer, filePaths As List(Of String)) Implements IFileDialogCallback.Continue
        Answer = selectedAcceptFilter & ":" & String.Join(",", filePaths)
    End Sub

    Public Sub Cancel() Implements IFileDialogCallback.Cancel
        Answer = "cancel"
    End Sub
End Class

Public Class DragData
    Implements IDragData
    Public Sub New(files As String())
        FileNames = files
    End Sub
    Public ReadOnly Property FileNames As IList(Of String) Implements IDragData.FileNames
End Class

Public Class MenuModel
    Implements IMenuModel
    ''' <summary>
    ''' Set by Clear, so a test can see that a menu handler emptied the model it was given.
    ''' </summary>
    Public Cleared As Boolean
    Public Sub Clear() Implements IMenuModel.Clear
        Cleared = True
    End Sub
End Class
