''' <summary>
''' Download states coded 0 to 4, with Unknow set apart at -1.
''' </summary>
Public Enum DownloadStates
    Unknow = -1
    Waitting = 0
    Downloading = 1
    Failed = 2
    Successful = 3
    Cancelled = 4
End Enum
