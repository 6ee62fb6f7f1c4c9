' Stand-ins for the maker's feedback and update servers, which can't be had: feedback gathers the
' logs into a folder under the program's data folder, and the update check reads the newest
' version from the address that the INI key UpdateUrl (section Main) names.
Public Class Feedback
    Private Shared ReadOnly m_files As New Dictionary(Of String, Boolean)

    Public Shared Sub AddLogFile(file As String, deleteAfterSubmit As Boolean)
        m_files(file) = deleteAfterSubmit
    End Sub

    ''' <summary>
    ''' Copies the added log files that exist into a new dated folder and tells the user where.
    ''' </summary>
    Public Shared Sub SubmitFeedback()
        Dim folder = IO.Path.Combine(Config.UserAppDataDir, "feedback", Now.ToString("yyyyMMdd-HHmmss"))
        IO.Directory.CreateDirectory(folder)
        For Each file In m_files.Where(Function(f) IO.File.Exists(f.Key))
            IO.File.Copy(file.Key, IO.Path.Combine(folder, IO.Path.GetFileName(file.Key)), True)
            If file.Value Then IO.File.Delete(file.Key)
        Next
        m_files.Clear()
        MessageBox.Show(CommInfo.Owner, "Your feedback and logs are saved in " & folder, CommInfo.AppInfo.LocalizedName)
    End Sub
End Class

Public Class Updater

    ''' <summary>
    ''' Compares the newest version with the app's and tells the user which is newer, or that it
    ''' could not check.
    ''' </summary>
    Public Shared Sub Check()
        Dim url = Utils.INI.GetINI("Main", "UpdateUrl", "", Config.AppConfigFile)
        Dim newest = If(url = "", "", Utils.GetVer(EasyHttp.Get(url).Html))
        Dim current = Utils.GetVer(CommInfo.AppInfo.Version)
        Dim text As String
        If newest = "" OrElse current = "" Then
            text = "Could not check for updates."
        ElseIf New Version(newest) > New Version(current) Then
            text = $"Version {newest} is available; this is version {current}."
        Else
            text = $"Version {current} is the newest."
        End If
        MessageBox.Show(CommInfo.Owner, text, CommInfo.AppInfo.LocalizedName)
    End Sub
End Class
