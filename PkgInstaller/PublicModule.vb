Imports PriviZo.Mobile.iPhone

Module PublicModule
    Public g_OutputPath As String
    ''' <summary>
    ''' The connected phone: InstallForm resets it and connects when it installs a package.
    ''' </summary>
    Public ndMobile As iPhoneInterface

    <STAThread()> _
    Public Sub Main()
        Dim frmInstall As New InstallForm
        If My.Application.CommandLineArgs.Count = 0 Then
            frmInstall.RegisterPxlFile(True)
        ElseIf My.Application.CommandLineArgs(0).Trim().ToLower() = "/register" Then
            frmInstall.RegisterPxlFile(False)
        ElseIf My.Application.CommandLineArgs(0).Trim().ToLower() = "/clear" Then
            frmInstall.ClearRegisterPxlFile()
        ElseIf My.Application.CommandLineArgs(0).Trim().ToLower() = "/view" Then
            Application.Run(New PkgInfoForm())
        ElseIf My.Application.CommandLineArgs(0).StartsWith("Zenranor://") Then
            Application.Run(New DownLoadForm())
        Else
            Application.Run(frmInstall)
        End If
        ' This runs after whichever branch was taken, so the output folder is removed when the
        ' form or command returns.
        If My.Computer.FileSystem.DirectoryExists(g_OutputPath) Then
            My.Computer.FileSystem.DeleteDirectory(g_OutputPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If
    End Sub
End Module
