' Replacement for the Zenvitor.CommUtilities library (not served): where the program keeps its
' data, log and settings.
Public Class Config

    ''' <summary>
    ''' One folder for the program's data, named after the program, under the user's
    ''' application-data folder.
    ''' </summary>
    Public Shared ReadOnly Property UserAppDataDir As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName)
        End Get
    End Property

    Public Shared ReadOnly Property UserAppDataPath As String
        Get
            Return UserAppDataDir
        End Get
    End Property

    Public Shared ReadOnly Property UserAppLogDir As String
        Get
            Return IO.Path.Combine(UserAppDataDir, "log")
        End Get
    End Property

    Public Shared ReadOnly Property AppConfigFile As String
        Get
            Return IO.Path.Combine(UserAppDataDir, "config.ini")
        End Get
    End Property

    Public Shared ReadOnly Property MyDocuments As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End Get
    End Property

    ''' <summary>
    ''' This library's own log, where it writes the errors that it does not pass on.
    ''' </summary>
    Public Shared ReadOnly Property CommUtilitiesLogFile As String
        Get
            Return IO.Path.Combine(UserAppLogDir, "commutilities.log")
        End Get
    End Property
End Class
