''' <summary>
''' Holds three enums: a manager state, a software lifecycle state with explicit codes 0 to 12 and
''' None set apart at 1000, and package kinds.
''' </summary>
Public Enum AppMgrState
    NotAllow
    None
    IsInstall
    IsUnstall
End Enum

Public Enum enSoftState
    None = 1000
    WaitforSafeValidate = 0
    SafeValidate = 1
    ValidateFail = 2
    ValidateSuccess = 3
    DangerSoft = &HC
    WaitforIntall = 4
    Installing = 5
    InstallFail = 6
    InstallSuccess = 7
    WaitforUninstall = 8
    Uninstalling = 9
    UninstallFailed = 10
    UninstallSuccess = 11
End Enum

Public Enum enmSoftType
    Pxl
    Installer
    ndInstaller
    ipa
    deb
    sevenzip
End Enum
