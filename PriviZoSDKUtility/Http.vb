Imports System.IO

''' <summary>
''' File downloads over HTTP, through DownloadHelper.
''' </summary>
Public Class Http

    ''' <summary>
    ''' Downloads url to savePath and tells whether the file was saved. progress, when given, is
    ''' called as bytes arrive; isAcceptRanges resumes a partial file left by an earlier try.
    ''' </summary>
    Public Function DownLoadFile(ByVal url As String, ByVal savePath As String, ByVal progress As EventHandler(Of DownloadProgressEventArgs), ByVal isAcceptRanges As Boolean) As Boolean
        Dim saved As Boolean = False
        Dim helper As New DownloadHelper()
        If progress IsNot Nothing Then AddHandler helper.DownloadProgress, progress
        AddHandler helper.DownloadCompleted, Sub(sender, e) saved = e.IsSuccess
        helper.Download(url, savePath, isAcceptRanges)
        Return saved
    End Function

    ''' <summary>
    ''' Downloads url to a new file in Folder.TempFolder and returns its path, or "" on failure.
    ''' keepFileName names the file after the url's file name instead of a unique name.
    ''' </summary>
    Public Function DownLoadFile(ByVal url As String, ByVal isAcceptRanges As Boolean, ByVal keepFileName As Boolean) As String
        Dim name As String = If(keepFileName, Path.GetFileName(New Uri(url).LocalPath), GetTempFileName())
        Dim savePath As String = Folder.TempFolder & name
        Directory.CreateDirectory(Folder.TempFolder)
        Return If(DownLoadFile(url, savePath, Nothing, isAcceptRanges), savePath, "")
    End Function
End Class
