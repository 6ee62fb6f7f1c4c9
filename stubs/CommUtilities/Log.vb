' Replacement for the Zenvitor.CommUtilities library (not served): a plain text log.
Public Class Log
    Private ReadOnly m_file As String
    Private ReadOnly m_version As String

    Public Sub New(file As String, version As String)
        m_file = file
        m_version = version
    End Sub

    ''' <summary>
    ''' This library's own log, started on first use.
    ''' </summary>
    Friend Shared ReadOnly Property Library As Log
        Get
            If m_library Is Nothing Then
                m_library = New Log(Config.CommUtilitiesLogFile, GetType(Log).Assembly.GetName().Version.ToString())
                m_library.Check()
            End If
            Return m_library
        End Get
    End Property
    Private Shared m_library As Log

    ''' <summary>
    ''' Starts the log: makes its folder and writes a line with the version.
    ''' </summary>
    Public Sub Check()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(m_file))
        Write("START", m_version)
    End Sub

    Public Sub e(ex As Exception)
        Write("ERROR", ex.ToString())
    End Sub

    Public Sub i(text As String)
        Write("INFO", text)
    End Sub

    Private Sub Write(level As String, text As String)
        SyncLock Me
            IO.File.AppendAllText(m_file, $"{Now:yyyy-MM-dd HH:mm:ss} {level} {text}{Environment.NewLine}")
        End SyncLock
    End Sub
End Class
