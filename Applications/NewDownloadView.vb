''' <summary>
''' The Download and Install views carry explicit codes 10 and 20 rather than defaults.
''' </summary>
Friend Enum NewDownloadView
    Download = 10
    Install = 20
End Enum
