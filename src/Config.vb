' Holds application-wide settings as shared members on top of the base configuration class: file
' paths, window sizing, and values read from and written to the INI file at Config.AppConfigFile.
' Most settings are not cached. GetAppConf reads the INI on each access and fills in defaults per
' key, and SetAppConf writes straight through and raises OnLanguageChanged when the language
' changes. DpiScale is shared state that MinimumSize and WindowSize multiply into every read, so
' it should be set before those are used.
Imports Zenvitor.CommUtilities

Public Class Config

    Inherits Zenvitor.CommUtilities.Config

    ''' <summary>
    ''' Fixed when the type is initialized and exposed read-only through ApiEncryptKey.
    ''' </summary>
    Shared ReadOnly _ApiEncryptKey As String = "<API_ENCRYPT_KEY>"
    Shared ReadOnly Property ApiEncryptKey As String
        Get
            Return _ApiEncryptKey
        End Get
    End Property

    Public Delegate Sub OnLanguageChangedEventHandler(lang As String)
    ''' <summary>
    ''' Raised by SetAppConf after the new language has been written, so a handler that reads
    ''' AppLanguage already gets the new value.
    ''' </summary>
    Public Shared Event OnLanguageChanged As OnLanguageChangedEventHandler

    ''' <summary>
    ''' Computed on every read, so it follows the current DpiScale; at a scale of 1.5 it is 2049 x
    ''' 1080.
    ''' </summary>
    Public Shared ReadOnly Property MinimumSize As Size
        Get
            Return New Size(1366 * DpiScale, 720 * DpiScale)
        End Get
    End Property

    Public Shared Property DpiScale As Single = 1.0

    Private Shared ReadOnly _AppID As Object = CType(341, CommProduct.enumProductID)
    Public Shared ReadOnly Property AppID As Object
        Get
            Return _AppID
        End Get
    End Property

    Public Shared ReadOnly Property AppInfo As CommProduct.CommProductInfo
        Get
            Return CommProduct.GetProductInfo(AppID, AppLanguage, AppType)
        End Get
    End Property

    Public Shared Function GetHomePage() As String
        Dim HomePage As String
        Dim langcode As String = Lang.GetLangCode(AppLanguage)
        ''special appType
        If AppType.StartsWith("ads-") Then
            HomePage = "https://mv-ads.example/templates"
        Else
            If langcode = "zh" Then
                HomePage = "https://mv-cn.example/templates"
            ElseIf langcode = "en" Then
                HomePage = "https://mv.example/templates"
            Else
                HomePage = "https://mv.example/" & langcode & "/templates"
            End If
        End If

        Return HomePage
    End Function

    Public Shared ReadOnly Property CefCacheDir As String
        Get
            Return IO.Path.Combine(Config.UserAppDataPath, "cef")
        End Get
    End Property

    Private Shared m_ua As String = String.Empty
    Public Shared ReadOnly Property UserAgent As String
        Get
            ' Built once on first read and reused after that, since the composed string is never
            ' empty.
            If String.IsNullOrEmpty(m_ua) Then
                m_ua = $"Chrome/63.0.3239.132 Windows/{My.Computer.Info.OSVersion} LightMV/{Application.ProductVersion}"
            End If
            Return m_ua
        End Get
    End Property

    Public Shared ReadOnly Property LogFile As String
        Get
            ' These paths are only composed here; no directory is created for them.
            Return IO.Path.Combine(Config.UserAppLogDir, "lightmv.log")
        End Get
    End Property

    Public Shared ReadOnly Property TasksFile As String
        Get
            Return IO.Path.Combine(Config.UserAppDataDir, "tasks.json")
        End Get
    End Property

    Public Shared ReadOnly Property OutputFolder As String
        Get
            Return GetAppConf("OutputFolder")
        End Get
    End Property

    Public Shared ReadOnly Property AppLanguage As String
        Get
            Return GetAppConf("Language")
        End Get
    End Property

    ''' <summary>
    ''' The value argument is the default handed to the INI read. After the read, Language,
    ''' OutputFolder and ConvertPriority get a built-in fallback when the result is empty; other
    ''' keys return whatever the INI read gave.
    ''' </summary>
    Public Shared Function GetAppConf(key As String, Optional value As String = "", Optional Section As String = "Main") As String
        Dim v = Utils.INI.GetINI(Section, key, value, Config.AppConfigFile)

        Select Case key
            Case "Language"
                If String.IsNullOrEmpty(v) Then v = "English"
            Case "OutputFolder"
                If String.IsNullOrEmpty(v) Then v = IO.Path.Combine(Config.MyDocuments, My.Application.Info.ProductName)
                ' Runs on every OutputFolder read, so the folder exists before a caller writes
                ' into it, whether the path came from the INI or from the Documents fallback.
                Utils.CreateDirectory(v)
            Case "ConvertPriority"
                If String.IsNullOrEmpty(v) Then v = "quality"
        End Select

        Return v
    End Function

    Public Shared Function SetAppConf(key As String, Optional value As String = "", Optional Section As String = "Main") As Boolean
        ' An empty output folder is stored as the Documents default rather than blank, matching
        ' what GetAppConf falls back to.
        If key = "OutputFolder" AndAlso String.IsNullOrEmpty(value) Then
            value = IO.Path.Combine(Config.MyDocuments, My.Application.Info.ProductName)
        End If

        Dim r = Utils.INI.WriteINI(Section, key, value, Config.AppConfigFile)

        ' An empty language is still written but is not announced to listeners.
        If key = "Language" AndAlso Not String.IsNullOrEmpty(value) Then
            RaiseEvent OnLanguageChanged(value)
        End If
        Return r
    End Function

    Public Shared Shadows ReadOnly Property AppType As String
        Get
            ' Shadows hides the base member of the same name, so code holding the base type still
            ' reaches the base version. The INI value is cached only once it is non-empty; an
            ' empty value is read again on each access.
            If String.IsNullOrEmpty(m_apptype) Then
                m_apptype = GetAppConf("AppType")
            End If
            Return m_apptype
        End Get
    End Property

    Private Shared m_apptype As String = String.Empty
    Public Shared Shadows ReadOnly Property AppVersion As String
        Get
            Dim v = GetAppConf("Version")
            ' Falls back to the executable's file version prefixed with V when no Version is
            ' configured or Utils.GetVer finds nothing in it.
            If String.IsNullOrEmpty(v) OrElse String.IsNullOrEmpty(Utils.GetVer(v)) Then
                v = "V" & Utils.GetFileVersion(Application.ExecutablePath)
            End If
            Return v
        End Get
    End Property

    Public Shared Shadows Property WindowSize As Size
        Get
            Dim sz = Utils.ParseWindowSize(GetAppConf("MainWindowSize"))
            ' An empty size is returned unscaled, so callers can still compare it with Size.Empty.
            If sz <> Drawing.Size.Empty Then
                sz = New Size(sz.Width * DpiScale, sz.Height * DpiScale)
            End If
            Return sz
        End Get
        Set(value As Size)
            ' The given size is written as is, e.g. 1280 by 720 becomes "1280x720". The getter
            ' multiplies whatever it reads by DpiScale.
            SetAppConf("MainWindowSize", $"{value.Width}x{value.Height}")
        End Set
    End Property
End Class
