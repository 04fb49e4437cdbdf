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


Public Module Common

    ''' <summary>
    ''' A new unique file name, to be placed in Folder.TempFolder.
    ''' </summary>
    Public Function GetTempFileName() As String
        Return Guid.NewGuid().ToString("N") & ".tmp"
    End Function

    ''' <summary>
    ''' The phone's clock value: seconds from Core Foundation's reference date, 2001-01-01 00:00:00 UTC.
    ''' </summary>
    Public Function GetPhoneTime(ByVal time As DateTime) As Long
        Return CLng(Math.Floor((time.ToUniversalTime() - New DateTime(2001, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds))
    End Function

    ''' <summary>
    ''' The name with each character that Windows forbids in file names replaced by "_".
    ''' </summary>
    Public Function GetLegalWinName(ByVal name As String) As String
        For Each c As Char In "\/:*?""<>|"
            name = name.Replace(c, "_"c)
        Next
        Return name
    End Function

    ''' <summary>
    ''' The encoding of a text file, from its byte-order mark, else the system default.
    ''' </summary>
    Public Function CheckEncoding(ByVal path As String) As System.Text.Encoding
        Dim bom(2) As Byte
        Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
            fs.Read(bom, 0, 3)
        End Using
        If bom(0) = &HEF AndAlso bom(1) = &HBB AndAlso bom(2) = &HBF Then Return System.Text.Encoding.UTF8
        If bom(0) = &HFF AndAlso bom(1) = &HFE Then Return System.Text.Encoding.Unicode
        If bom(0) = &HFE AndAlso bom(1) = &HFF Then Return System.Text.Encoding.BigEndianUnicode
        Return System.Text.Encoding.Default
    End Function
End Module

Public Module Common2

    ''' <summary>
    ''' Unpacks the zip file into targetFolder, creating its sub-folders.
    ''' </summary>
    Public Sub unzip(ByVal zipFile As String, ByVal targetFolder As String)
        Dim zip As New ICSharpCode.SharpZipLib.Zip.FastZip()
        zip.ExtractZip(zipFile, targetFolder, Nothing)
    End Sub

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
