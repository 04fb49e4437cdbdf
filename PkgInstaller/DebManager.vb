' Declares DebManager, whose shared constructor runs Startup before first use, plus result and
' state enumerations for repositories, refreshing, version comparison, package kinds and uninstall
' failures.
Imports ndUtility.PriviZo
Imports ndUtility.NativeDeb

Public Class DebManager
    ''' <summary>
    ''' Runs once, before any instance is created or any shared member is used.
    ''' </summary>
    Shared Sub New()
        Startup()
    End Sub

#Region "私有字段"
    Private m_LocalPackagesFolder As String
    Private m_localDebDB As String
    Private m_CydiaPackagesFolder As String
    Private m_CydiaSourceFolder As String
    Friend m_SourcesList As List(Of ndDebSourceInfo)
    Friend m_SectionList As List(Of String)
    Friend m_RepoDB As RepoDB
    Private m_RepoManager As RepoManager
    Private m_isOperatingSources As Boolean
#End Region


End Class

#Region "枚举"
Public Enum AddRepositoryResult
    Success = 0
    HasExisted
    InvalidUrl
    UnknownError
End Enum
Public Enum RefreshingState
    Waiting
    Working
    [Error]
    Completed
End Enum
''' <summary>
''' Other is -1, then implicit numbering gives GreaterEqual 0 through Lower 3.
''' </summary>
Friend Enum VersionCompare
    Other = -1
    GreaterEqual = 0
    Greater
    LowerEqual
    Lower
End Enum
Public Enum enmSoftType
    Pxl
    Installer
    ndInstaller
    ipa
    deb
    sevenzip
End Enum

Friend Enum unInstallFailType
    SystemNeed
    Depended
    Fail
    Other
End Enum
#End Region
