''' <summary>
''' Names four download states, backed by integer values zero through three.
''' </summary>
Public Enum DownloadStatus As Integer
    Downloading = 0
    Paused = 1
    Completed = 2
    Failed = 3
End Enum
