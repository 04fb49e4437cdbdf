Imports System.io
Imports PriviZo
Imports System.Web.HttpUtility
Imports PriviZo.SDK.CData


''' <summary>
''' Waitting is 0, so an unset DownloadStates variable reads as waiting; Unknow is -1, outside
''' the 0 to 4 range.
''' </summary>
Public Enum DownloadStates
    Unknow = -1
    Waitting = 0
    Downloading = 1
    Failed = 2
    Successful = 3
    Cancelled = 4
End Enum



Public Enum [Module]
    Yingyin
    EBook
    App
    Wallpaper
    Theme
    RingTone
    iPod
    Unknow
End Enum

Public Enum SettingName
    VideoPath
    SoftwarePath
    SHBakeupPath
    EBookPath
End Enum

Public Enum SettingType
    None
    BaseSetting
    DownloadSetting
End Enum

Public Enum WindowStyle
    Normal = 1
    Minimized = 2
    Maximized = 3
End Enum

Public Enum WshWindowStyle
    WshNormalFocus = 1
    WshMaximizedFocus = 3
    WshMinimizedFocus = 7
End Enum


Public Module Common2

    ''' <summary>
    ''' Ansi passes both paths in the system code page, so characters it cannot represent do not
    ''' reach the native call.
    ''' </summary>
    Friend Declare Ansi Function CFPropertyListToXML Lib "CoreFoundation.dll" (ByVal srcFile As String, ByVal tarFile As String) As Integer

#Region "TYPES"
    ''' <summary>
    ''' Each value is its own bit, so they combine with Or.
    ''' </summary>
    Public Enum enmCallType
        Method = &H1
        [Get] = &H2
        [Let] = &H4
        [Set] = &H8
    End Enum


#End Region
End Module

Public Enum enmFileType
    File
    Folder
End Enum
