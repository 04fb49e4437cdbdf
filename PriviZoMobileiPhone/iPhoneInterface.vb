' Holds the state of one connected device: identity and version fields, the low-level device and
' wifi handles, the path table and the PC-side folders, plus events for connection changes and for
' deletes on the device. Setting ConnectMode does not store a value but passes it to
' ConnectiPhone. IsConnected calls isiPhoneConnected on every read, and Resolution calls
' GetiPhoneResolution on every read. GetPlist reads a file through the device handle and returns
' it as UTF-8 text.
Partial Public Class iPhoneInterface

#Region "private member variable defines"

    Private m_ConnectMode As ConnectMode
    ''' <summary>
    ''' Four strings declared in one statement; each starts as Nothing.
    ''' </summary>
    Private m_iPhoneVersion, m_DeviceType, m_iPhoneName, m_iPhoneCurrentLang As String
    Private m_iPhoneSerial As String
    Private m_IMEI As String
    Private m_UUID As String
    Private m_IMSI As String
    Private m_ICCID As String
    Private m_PhoneNumber As String
    Private m_ECID As Long
    Private m_BasebandSerialNumber As String
    Private m_BasebandGoldCertId As Long
    Private m_HardwareModel As String
    Private m_BluetoothMac As String
    Private m_BasebandVersion As String
    Private m_BuildVersion As String
    Private m_FirmwareVersion As String
    Private m_DeviceClass As String
    Private m_RegionInfo As String
    Private m_DeviceModel As String

    ''' <summary>
    ''' GetPlist depends on this handle and returns an empty string while it is Nothing.
    ''' </summary>
    Private m_iPhone As iPhone
    Private m_iPhoneWifi As iPhoneWifi


    Private m_CommonPath As iPhoneCommonPath

    Private m_PcSuiteFolder As String
    Private m_TempFolder As String

#End Region

#Region "events defines"


    Public Event ConnectStateNotify As DisConnectEventHandler
    Public Event ConnectEvent As iPhoneConnectEventHandler
    ''' <summary>
    ''' Handlers receive the path, whether it is a directory and a cancel flag they can set; the
    ''' Deleted event's arguments carry success and any exception instead.
    ''' </summary>
    Public Event DirectoryOrFileDeleting As EventHandler(Of iPhoneDirectoryOrFileDeletingEventArgs)
    Public Event DirectoryOrFileDeleted As EventHandler(Of iPhoneDirectoryOrFileDeletedEventArgs)

#End Region

#Region "Public properties"


    ''' <summary>
    ''' Backing field for the read-only UsbConnectionStateCode, so it can be assigned only inside
    ''' this class.
    ''' </summary>
    Private m_UsbConnectionStateCode As String
    Public ReadOnly Property UsbConnectionStateCode() As String
        Get
            Return m_UsbConnectionStateCode
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Both start False and are set by the write-only properties below.
    ''' </summary>
    Private _isDaemonInstalled, _isJailbreaked As Boolean

#Region "iTunes version help properties"

    Public Shared ReadOnly Property iTunesVersion As String


    Public Shared ReadOnly Property iTunesPath As String

    Public WriteOnly Property ConnectMode As ConnectMode
        Set(value As ConnectMode)
            ' Each assignment calls ConnectiPhone with the value, so setting the same mode twice
            ' calls it twice.
            Me.ConnectiPhone(value)
        End Set
    End Property

    '
    ' Use this property instead of IsiPhoneConnected() to make sure connection is right
    '
    Public ReadOnly Property IsConnected() As Boolean
        Get


            ' Nothing is cached here; each read reflects the result of the check at that moment.
            Return Me.isiPhoneConnected()
        End Get
    End Property


    Public WriteOnly Property IsDaemonInstalled() As Boolean
        Set(value As Boolean)
            _isDaemonInstalled = value
        End Set
    End Property


    Public WriteOnly Property IsJailbreaked() As Boolean
        Set(value As Boolean)
            _isJailbreaked = value
        End Set
    End Property


    Public ReadOnly Property Serial As String

    Public ReadOnly Property FirewireId As String

    Public ReadOnly Property Version As String

    Public ReadOnly Property VersionNumber As Integer


    Public ReadOnly Property CommonPath() As iPhoneCommonPath

    Public ReadOnly Property PhoneName() As String

    Public ReadOnly Property PhoneCurrentLang() As String

    Public ReadOnly Property PhoneCurrentLangLproj() As String

    Public ReadOnly Property Resolution() As Drawing.Size
        Get
            ' Computed again on each read rather than stored.
            Return GetiPhoneResolution()
        End Get

    End Property

    Public ReadOnly Property MapDeviceTypeToWebPsys() As String

    ''' <summary>
    ''' Bytes that are not valid UTF-8 come back as replacement characters. When there is no handle
    ''' or the path does not exist, the result is an empty string rather than Nothing, so callers
    ''' cannot tell a missing file from an empty one.
    ''' </summary>
    Public Function GetPlist(path As String) As String
        ' AndAlso short-circuits, so Exists is never called on a Nothing handle.
        If m_iPhone IsNot Nothing AndAlso m_iPhone.Exists(path) Then Return Text.Encoding.UTF8.GetString(m_iPhone.ReadAllBytes(path))
        Return ""
    End Function

    Public ReadOnly Property DeviceType() As String


    Public ReadOnly Property DeviceAllVersion() As String()


    Public ReadOnly Property DeviceAllModelName() As String()


    Public ReadOnly Property DeviceModelName() As String


    Public ReadOnly Property HardwareModel() As String


    Public ReadOnly Property DeviceModel() As String


    Public ReadOnly Property RegionInfo() As String


    Public ReadOnly Property BluetoothMAC() As String



    Public ReadOnly Property DeviceClass() As String


#End Region

#Region "Public phone info properties"

    Public ReadOnly Property PhoneNumber() As String


    Public ReadOnly Property UUID() As String


    Public ReadOnly Property ECID() As Long


    Public ReadOnly Property BBSerialNumber() As String


    Public ReadOnly Property BBGoldCertId() As Long


    Public ReadOnly Property IMSI() As String


    Public ReadOnly Property ICCID() As String


    Public ReadOnly Property BasebandVersion() As String


    Public ReadOnly Property BuildVersion() As String


    Public ReadOnly Property FirmwareVersion() As String


    Public ReadOnly Property PhoneDaemonIsStillRunning As Boolean

#End Region
End Class
