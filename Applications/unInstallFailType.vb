''' <summary>
''' Reasons an uninstall failed, implicitly numbered 0 to 3 in declared order.
''' </summary>
Friend Enum unInstallFailType
    SystemNeed
    Depended
    Fail
    Other
End Enum
