''' <summary>
''' Derives each path the program uses from its startup folder and creates the working folders on
''' request. The read-only fields are set once, when the module is first used, by appending fixed
''' names to AppFolder or MobileFolder.
''' </summary>
Public Module Folder

    Public ReadOnly AppFolder As String = AppPath
    ''' <summary>
    ''' Module fields are set in declaration order, so AppFolder must stay above every field built
    ''' from it, or they would become relative paths such as "Mobile\".
    ''' </summary>
    Public ReadOnly MobileFolder As String = AppFolder & "Mobile\"


    Public ReadOnly DownloadPkg As String = AppFolder & "DownloadPkg\"
    Public ReadOnly DataFolder As String = AppFolder & "Data\"
    Public ReadOnly BackupFolder As String = MobileFolder & "Backup\"
    Public ReadOnly ScreenSnapFolder As String = MobileFolder & "ScreenSnap\"
    Public ReadOnly iPhoneIconsFolder As String = MobileFolder & "iPhoneIcons\"
    Public ReadOnly DefaultDownloadSavePath As String = AppFolder & "Download\"

    Public ReadOnly PcSuiteFolder As String = IO.Path.GetTempPath() & "PC Suite\"

    Public ReadOnly TempFolder As String = AppFolder & "Temp\"
    Public ReadOnly UpdaterApp As String = AppFolder & "Update.exe"

    Public ReadOnly NewUpdaterApp As String = AppFolder & "Mobile\NewUpdater.exe"

    Public ReadOnly DllsFolder As String = AppFolder & "Dlls\"


    'htmls
    Public ReadOnly NetworkErrorHtml As String = AppFolder & "Htmls\NetworkError.html"
    Public ReadOnly DeviceConnectionGuideHtml As String = AppFolder & "Htmls\ConnectionGuide.html"
    Public ReadOnly UsbConnectionGuideHtml As String = AppFolder & "Htmls\UsbConnectionGuide.html"
    Public ReadOnly WifiConnectionGuide1Html As String = AppFolder & "Htmls\WifiConnectionGuide1.html"
    Public ReadOnly WifiConnectionGuide2Html As String = AppFolder & "Htmls\WifiConnectionGuide2.html"

    'ini
    Public ReadOnly ConfigIniFile As String = AppFolder & "Config.ini"

    ''' <summary>
    ''' The program's folder, ending with a backslash.
    ''' </summary>
    Public ReadOnly Property AppPath() As String
        Get
            ' Trimming any trailing slash before appending one leaves exactly one backslash:
            ' "C:\App" and "C:\App\" both become "C:\App\". The concatenations above depend on
            ' this.
            Return Application.StartupPath.TrimEnd("\"c, "/"c) & "\"
        End Get
    End Property

    ''' <summary>
    ''' Creates the folders named above that are missing.
    ''' </summary>
    Public Sub CheckFolder()
        For Each f As String In New String() {AppFolder, MobileFolder, DownloadPkg, DataFolder, BackupFolder, ScreenSnapFolder, iPhoneIconsFolder, DefaultDownloadSavePath, PcSuiteFolder, TempFolder, DllsFolder}
            ' CreateDirectory also makes missing parent folders, so the list order doesn't matter
            ' here.
            If f IsNot Nothing AndAlso Not IO.Directory.Exists(f) Then
                IO.Directory.CreateDirectory(f)
            End If
        Next
    End Sub
End Module
