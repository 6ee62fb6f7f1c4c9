''' <summary>
''' 日志
''' </summary>
''' <remarks></remarks>
Public Class Logger

    ''' <summary>
    ''' Created lazily on first access of Log and reused afterwards.
    ''' </summary>
    Private Shared m_log As Zenvitor.CommUtilities.Log = Nothing
    Public Shared ReadOnly Property Log As Zenvitor.CommUtilities.Log
        Get
            If m_log Is Nothing Then
                m_log = New Zenvitor.CommUtilities.Log(Config.LogFile, Config.AppVersion)
                ' Check runs once, right after creation; creating the log reads Config.LogFile and
                ' Config.AppVersion.
                m_log.Check()
            End If
            Return m_log
        End Get
    End Property
End Class
