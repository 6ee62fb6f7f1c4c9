' Stand-in for CefSharp's start-up: there is no Chromium to start, so Initialize only records that
' it ran.
Namespace CefSharp

    Public NotInheritable Class Cef
        Public Shared ReadOnly Property IsInitialized As Boolean

        Public Shared Sub Initialize(settings As CefSettings)
            _IsInitialized = True
        End Sub

        Public Shared Sub EnableHighDPISupport()
        End Sub
    End Class

    Public Class CefSettings
        Public Property CachePath As String
        Public Property UserAgent As String
        Public ReadOnly Property CefCommandLineArgs As New Dictionary(Of String, String)
    End Class

    Public NotInheritable Class CefSharpSettings
        Public Shared Property LegacyJavascriptBindingEnabled As Boolean
    End Class
End Namespace
