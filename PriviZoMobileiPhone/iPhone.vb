' Holds the state of one attached phone: native handles for the device and its AFC service, a
' connection flag, a current directory, install-progress counters and a timer, and read-only
' device information properties. The constructor calls CreateNewConnection and swallows any
' exception from it, so construction completes even when that call fails. Events announce
' connection changes, restore-mode entry and exit, and file deletions. The nested helper classes
' bundle the arguments of a data transfer and of install progress reporting.
Imports System.Threading
Imports System.IO
Imports System.Timers
Imports DriverDetector


Partial Friend Class iPhone
	Private dnc As DeviceNotificationCallback
	Private dfuConnectCallback As DeviceRestoreNotificationCallback
	Private recoveryConnectCallback As DeviceRestoreNotificationCallback
	Private dfuDisconnectCallback As DeviceRestoreNotificationCallback
	Private recoveryDisconnectCallback As DeviceRestoreNotificationCallback
	Private m_DeviceDetectorMsg As DriverDetector.MSG_X


	Public Sub m_DeviceDetectorMsg_OnDriverDetect(ByVal driInfo As DriverDetector.DriverInfo)

		Dim drvType As DriverDetector.DriverType = driInfo.DriverType
		If drvType = DriverType.Unknown Then
		End If
	End Sub

#Region "成员变量"
	Friend hDevice As IntPtr
	Friend hAFC As IntPtr
	Friend sockAFC As IntPtr
	Private connected As Boolean
	Dim current_directory As String
	Private DataTransfer_Buffer_Size As Integer = 1572863

	Private iPhoneDeviceHasInitialize As Boolean = False
	Private iTunesMobileDeviceVersion_Is_Greater_Than_82 As Boolean = False
	Private iTunesMobileDeviceDllPath As String = ""


	''' <summary>
	''' Shared, so one value applies to every iPhone instance.
	''' </summary>
	Public Shared iTunesVersionKind As iTunesVersionType


#End Region


#Region "事件"

	Friend Event iPhoneDirectoryOrFileDeleting As EventHandler(Of iPhoneDirectoryOrFileDeletingEventArgs)
	Friend Event iPhoneDirectoryOrFileDeleted As EventHandler(Of iPhoneDirectoryOrFileDeletedEventArgs)
	Public Event Connect As ConnectEventHandler
	Public Event Disconnect As ConnectEventHandler
	Public Event DfuConnect As EventHandler
	Public Event DfuDisconnect As EventHandler
	Public Event RecoveryModeEnter As EventHandler
	Public Event RecoveryModeLeave As EventHandler
	Public Event ConnectStateNotify As DisConnectEventHandler

#End Region

	''' <summary>
	''' Both separators count, so paths split on '/' as well as '\'.
	''' </summary>
	Private Shared path_separators As Char() = New Char() {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}

    Public Sub New()
		' Any exception from CreateNewConnection is discarded, leaving fields at their defaults or
		' as far as that call set them.
		Try
			Me.CreateNewConnection()
		Catch e As Exception
		End Try
	End Sub

	Private WaitInstallingTime As System.Timers.Timer
	Private m_AppCallBack As StoryRuningProgressHandler
	Private m_installArgs As StoryRuningProgressEventArgs

	Private m_IMSI As Object = String.Empty

	''' <summary>
	''' CStr(10000) gives "10000", the value ConnectionStateCode reports until this field is
	''' changed.
	''' </summary>
	Private m_ConnectionStateCode As String = CStr(10000)

	''' <summary>
	''' Carries one transfer's phone, source and destination paths, and progress and completion
	''' callbacks. The setters are write-only, so values can be replaced after construction but not
	''' read from outside.
	''' </summary>
	Class DataTransferAsyncHelper
		Private phone As iPhone
		Private srcPath As String = ""
		Private destPath As String = ""
		Private pCallback As DataTransferDelegate = Nothing
		Private cCallback As DataTransferCompletedDelegate = Nothing

		Public Sub New(ByVal phone As iPhone, ByVal srcPath As String, ByVal destPath As String, ByVal pCallback As DataTransferDelegate, ByVal cCallback As DataTransferCompletedDelegate)
			Me.srcPath = srcPath
			Me.destPath = destPath
			Me.pCallback = pCallback
			Me.cCallback = cCallback
			Me.phone = phone
		End Sub

		Public WriteOnly Property SourcePath() As String
			Set(ByVal value As String)
				srcPath = value
			End Set
		End Property

		Public WriteOnly Property DestinationPath() As String
			Set(ByVal value As String)
				destPath = value
			End Set
		End Property
		Public WriteOnly Property ProgressCallBack() As DataTransferDelegate
			Set(ByVal value As DataTransferDelegate)
				pCallback = value
			End Set
		End Property
		Public WriteOnly Property CompletedCallBack() As DataTransferCompletedDelegate
			Set(ByVal value As DataTransferCompletedDelegate)
				cCallback = value
			End Set
		End Property

	End Class


#Region "安装"
	Friend Sub Copy(ByVal sourceName As String, ByVal destName As String)
		' File.ReadAllBytes loads the whole local file into memory before WriteAllBytes runs, so a
		' missing or unreadable source throws before anything is written to destName.
		WriteAllBytes(destName, File.ReadAllBytes(sourceName))
	End Sub

	Friend Function GetDirectoryRoot(ByVal path As String) As String
		' Returns "/" for every argument, including Nothing.
		Return "/"
	End Function

	Friend Function GetCurrentDirectory() As String
		' Gives whatever the CurrentDirectory setter last stored, or Nothing if it was never set.
		Return current_directory
	End Function

	Public Enum iTunesVersionType
		iTunes92
		iTunes91
		iTunesOld
	End Enum

#Region "附加"

	''' <summary>
	''' Keeps a progress callback together with a start, end and maximum value and a message, all
	''' fixed at construction.
	''' </summary>
	Friend Class InstallCallBackClass
		Private callBack As StoryRuningProgressHandler
		Private StartValue As Integer
		Private EndValue As Integer
		Private m_maxValue As Integer
		Private m_strinfo As String = String.Empty

		Public Sub New(ByVal m_callback As StoryRuningProgressHandler, ByVal mStartValue As Integer, ByVal mEndValue As Integer, ByVal maxValue As Integer, ByVal strInfo As String)
			callBack = m_callback
			StartValue = mStartValue
			EndValue = mEndValue
			m_maxValue = maxValue
			m_strinfo = strInfo
		End Sub
	End Class

	Private TransferNum As Integer
	Private TransferNumEd As Integer = 0
	Private lastTransferNumEd As Integer = 0
	Private WaitInstallTime As Integer = 5000
	Private WaitInstallMaxTime As Integer = 4 * 60


	Private WaitInstallTimed As Integer = 0

	Private InstallCallBack As InstallCallBackClass = Nothing

	Private Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
	End Sub

	Public ReadOnly Property ConnectionStateCode() As String
		Get
			Return m_ConnectionStateCode
		End Get
	End Property

#End Region


#End Region

#Region "属性"
	''' <summary>
	''' These are auto-implemented read-only properties. Inside this class they can be assigned only
	''' in a constructor or through their hidden backing fields, such as _DeviceHandle.
	''' </summary>
	Public ReadOnly Property DeviceHandle As Object
	Public ReadOnly Property DeviceObject As Object


	Public ReadOnly Property ActivationState As String
	Public ReadOnly Property IsConnected As Boolean
		Get
			Return connected
		End Get
	End Property

	Public ReadOnly Property Device As Object
		Get
			' Same value as DeviceObject.
			Return DeviceObject
		End Get
	End Property

	Public ReadOnly Property AFCHandle() As IntPtr
		Get
			' hAFC is Friend, so other code in the assembly can change the handle this property
			' returns.
			Return hAFC
		End Get
	End Property

	Private ReadOnly Property IsPaired As Boolean

	Public WriteOnly Property CurrentDirectory As String
		Set(ByVal value As String)
			' Write-only; the stored value is read back through GetCurrentDirectory.
			current_directory = value
		End Set
	End Property
#Region "设备信息"

	''' <summary>
	''' Like the other device information properties, these start as Nothing, or 0 for numeric ones,
	''' until their backing fields are set.
	''' </summary>
	Public ReadOnly Property PhoneNumber As String


	''' <summary>
	''' iPhone Unique device ID
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property UniqueDeviceID As String


	''' <summary>
	''' 芯片ID
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property UniqueChipID() As Long

	Public ReadOnly Property BasebandSerialNumber As String

	Public ReadOnly Property BasebandGoldCertId As Long

	Public ReadOnly Property SerialNumber As String

	Public ReadOnly Property IMSI As String


	Public ReadOnly Property IMEI As String

	Public ReadOnly Property ICCID As String

	Public ReadOnly Property HardwareModel As String
	Public ReadOnly Property ModelNumber As String
	Public ReadOnly Property RegionInfo As String
	Public ReadOnly Property BluetoothMAC As String
	Public ReadOnly Property WifiMAC As String
	Public ReadOnly Property DeviceClass As String
	Public ReadOnly Property DeviceName As String
	Public ReadOnly Property BasebandVersion As String
	Public ReadOnly Property Version As String

	Public ReadOnly Property ProductID As System.UInt32
	Public ReadOnly Property DeviceType As String
	Public ReadOnly Property BuildVersion As String
	Public ReadOnly Property FirmwareVersion As String
#End Region
#End Region

#Region "iPhone信息"


#End Region
End Class
