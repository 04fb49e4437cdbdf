Imports System.Text

''' <summary>
''' The connection and the phone's files and daemon commands, through iPhone (USB) or iPhoneWifi.
''' </summary>
Partial Public Class iPhoneInterface

    Private Sub ConnectiPhone(ByVal mode As ConnectMode)
        m_ConnectMode = mode
        If mode = Global.PriviZo.Mobile.iPhone.ConnectMode.WIFI Then
            m_iPhoneWifi = New iPhoneWifi
            Return
        End If
        If m_iPhone IsNot Nothing Then Return
        m_iPhone = New iPhone
        AddHandler m_iPhone.Connect, AddressOf iPhone_Connect
        AddHandler m_iPhone.ConnectStateNotify, Sub(sender, e) RaiseEvent ConnectStateNotify(Me, e)
        AddHandler m_iPhone.iPhoneDirectoryOrFileDeleting, Sub(sender, e) RaiseEvent DirectoryOrFileDeleting(Me, e)
        AddHandler m_iPhone.iPhoneDirectoryOrFileDeleted, Sub(sender, e) RaiseEvent DirectoryOrFileDeleted(Me, e)
        ' A phone already attached was reported while iPhone subscribed, before these handlers.
        If m_iPhone.IsConnected Then iPhone_Connect(m_iPhone, Nothing)
    End Sub

    Private Function isiPhoneConnected() As Boolean
        If m_ConnectMode = Global.PriviZo.Mobile.iPhone.ConnectMode.WIFI Then Return m_iPhoneWifi IsNot Nothing AndAlso m_iPhoneWifi.IsConnected
        Return m_iPhone IsNot Nothing AndAlso m_iPhone.IsConnected
    End Function

    ''' <summary>
    ''' Takes the device's values into the read-only properties and raises ConnectEvent.
    ''' </summary>
    Private Sub iPhone_Connect(ByVal sender As Object, ByVal e As ConnectEventArgs)
        _Serial = m_iPhone.SerialNumber
        _Version = m_iPhone.Version
        ' "3.1.2" gives 312 and "2.0" gives 200.
        _VersionNumber = CInt(Val((Version & "").Replace(".", "").PadRight(3, "0"c)))
        _PhoneName = m_iPhone.DeviceName
        _DeviceType = m_iPhone.DeviceType
        _HardwareModel = m_iPhone.HardwareModel
        _DeviceModel = m_iPhone.ModelNumber
        _RegionInfo = m_iPhone.RegionInfo
        _BluetoothMAC = m_iPhone.BluetoothMAC
        _DeviceClass = m_iPhone.DeviceClass
        _PhoneNumber = m_iPhone.PhoneNumber
        _UUID = m_iPhone.UniqueDeviceID
        _ECID = m_iPhone.UniqueChipID
        _BBSerialNumber = m_iPhone.BasebandSerialNumber
        _BBGoldCertId = m_iPhone.BasebandGoldCertId
        _IMSI = m_iPhone.IMSI
        _ICCID = m_iPhone.ICCID
        m_IMEI = m_iPhone.IMEI
        _BasebandVersion = m_iPhone.BasebandVersion
        _BuildVersion = m_iPhone.BuildVersion
        _FirmwareVersion = m_iPhone.FirmwareVersion
        _CommonPath = New iPhoneCommonPath(Me)
        m_UsbConnectionStateCode = m_iPhone.ConnectionStateCode
        RaiseEvent ConnectEvent(Me, New NotificationMessage(Global.PriviZo.Mobile.iPhone.ConnectMode.USB, ConnectNotificationMessage.Connected, Version, ""))
    End Sub

    ''' <summary>
    ''' The screen size of the connected DeviceType.
    ''' </summary>
    Private Function GetiPhoneResolution() As Drawing.Size
        Dim type As String = DeviceType & ""
        If type.StartsWith("iPad") Then Return New Drawing.Size(768, 1024)
        If type.StartsWith("iPhone3") OrElse type.StartsWith("iPod4") Then Return New Drawing.Size(640, 960)
        Return New Drawing.Size(320, 480)
    End Function

#Region "Files on the phone"
    Public Function Exists(ByVal path As String) As Boolean
        Return m_iPhone.Exists(path)
    End Function

    ''' <summary>
    ''' The names of path's sub-directories, without the path.
    ''' </summary>
    Public Function GetDirectories(ByVal path As String) As String()
        Return m_iPhone.GetEntries(path, True)
    End Function

    ''' <summary>
    ''' The names of path's files, without the path.
    ''' </summary>
    Public Function GetFiles(ByVal path As String) As String()
        Return m_iPhone.GetEntries(path, False)
    End Function

    ''' <summary>
    ''' The file's size in bytes, 0 when it is not on the phone.
    ''' </summary>
    Public Function FileSize(ByVal path As String) As Long
        Dim info As iPhoneFileInfo = m_iPhone.GetFileInfo(path)
        Return If(info Is Nothing, 0, info.Size)
    End Function

    Public Function CreateDirectory(ByVal path As String) As Boolean
        Return m_iPhone.CreateDirectory(path)
    End Function

    Public Function DeleteFile(ByVal path As String) As Boolean
        Return m_iPhone.DeleteFile(path)
    End Function

    Public Function DeleteDirectory(ByVal path As String, ByVal recursive As Boolean) As Boolean
        Return m_iPhone.DeleteDirectory(path, recursive)
    End Function

    Public Function CopyToPhone(ByVal pcFile As String, ByVal phoneFile As String) As Boolean
        Return Succeeds(Sub() m_iPhone.Copy(pcFile, phoneFile))
    End Function

    Public Function DownFromPhone(ByVal phoneFile As String, ByVal pcFile As String) As Boolean
        Return Succeeds(Sub() m_iPhone.Download(phoneFile, pcFile))
    End Function

    ''' <summary>
    ''' Whether work ran without an error.
    ''' </summary>
    Private Shared Function Succeeds(ByVal work As Action) As Boolean
        Try
            work()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Daemon commands"
    ''' <summary>
    ''' Has the phone's daemon change the owners: list holds lines of "path&lt;TAB&gt;owner".
    ''' </summary>
    Public Function Chown(ByVal list As String) As Boolean
        Return DaemonCommand("chown" & vbLf & list)
    End Function

    Public Function Restart() As Boolean
        Return DaemonCommand("restart")
    End Function

    Public Function KillProcess(ByVal name As String) As Boolean
        Return DaemonCommand("kill" & vbLf & name)
    End Function

    ''' <summary>
    ''' Drops the command as a new file into the daemon's command folder, where the daemon takes it.
    ''' </summary>
    Private Function DaemonCommand(ByVal command As String) As Boolean
        Return Succeeds(Sub() m_iPhone.WriteAllBytes(iPhoneCommonPath.DaemonCmdFolder & "/" & Guid.NewGuid().ToString("N"), Encoding.UTF8.GetBytes(command)))
    End Function
#End Region
End Class
