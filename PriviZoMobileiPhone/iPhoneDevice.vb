Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' iPhone's calls into Apple's MobileDevice library: device notifications, the lockdown session that
''' gives the device's values, and the file service (AFC) that reads and writes the phone's files.
''' </summary>
Partial Friend Class iPhone
	''' <summary>
	''' Every import below names this library with cdecl; it is loaded on the first call, so it must
	''' be on the DLL search path by then.
	''' </summary>
	Private Const MobileDeviceDll As String = "iTunesMobileDevice.dll"
	''' <summary>
	''' AFCFileRefOpen modes: read only, and write (created or truncated).
	''' </summary>
	Private Const AFC_FOPEN_RDONLY As Integer = 1
	Private Const AFC_FOPEN_WRONLY As Integer = 3

	''' <summary>
	''' The library keeps the callback's function pointer, so the delegate must stay referenced,
	''' which CreateNewConnection does through the dnc field and the subscribed list.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceNotificationSubscribe(ByVal callback As DeviceNotificationCallback, ByVal unused1 As UInteger, ByVal unused2 As UInteger, ByVal unused3 As UInteger, ByRef notification As IntPtr) As Integer
	End Function

	''' <summary>
	''' The four callbacks are, in order, DFU connect, recovery connect, DFU disconnect and recovery
	''' disconnect; CreateNewConnection passes its fields in that order.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMRestoreRegisterForDeviceNotifications(ByVal dfuConnect As DeviceRestoreNotificationCallback, ByVal recoveryConnect As DeviceRestoreNotificationCallback, ByVal dfuDisconnect As DeviceRestoreNotificationCallback, ByVal recoveryDisconnect As DeviceRestoreNotificationCallback, ByVal unknown0 As UInteger, ByVal userInfo As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceConnect(ByVal device As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceIsPaired(ByVal device As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceValidatePairing(ByVal device As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceStartSession(ByVal device As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceCopyValue(ByVal device As IntPtr, ByVal domain As IntPtr, ByVal key As IntPtr) As IntPtr
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AMDeviceStartService(ByVal device As IntPtr, ByVal serviceName As IntPtr, ByRef handle As IntPtr, ByVal unknown As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCConnectionOpen(ByVal handle As IntPtr, ByVal ioTimeout As UInteger, ByRef conn As IntPtr) As Integer
	End Function

	''' <summary>
	''' With no CharSet given, path strings are marshalled as ANSI in the system code page, here and
	''' in the other AFC path calls.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCFileInfoOpen(ByVal conn As IntPtr, ByVal path As String, ByRef info As IntPtr) As Integer
	End Function

	''' <summary>
	''' Hands back one key and value per call; GetFileInfo stops when key comes back as Zero.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCKeyValueRead(ByVal info As IntPtr, ByRef key As IntPtr, ByRef value As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCKeyValueClose(ByVal info As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCDirectoryOpen(ByVal conn As IntPtr, ByVal path As String, ByRef dir As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCDirectoryRead(ByVal conn As IntPtr, ByVal dir As IntPtr, ByRef name As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCDirectoryClose(ByVal conn As IntPtr, ByVal dir As IntPtr) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCDirectoryCreate(ByVal conn As IntPtr, ByVal path As String) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCRemovePath(ByVal conn As IntPtr, ByVal path As String) As Integer
	End Function

	''' <summary>
	''' The handle is a 64-bit value that ReadAllBytes and WriteAllBytes pass unchanged to the read,
	''' write and close calls.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCFileRefOpen(ByVal conn As IntPtr, ByVal path As String, ByVal mode As Integer, ByRef handle As Long) As Integer
	End Function

	''' <summary>
	''' len goes in as the buffer's capacity and comes out as the bytes read; zero means the end of
	''' the file.
	''' </summary>
	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCFileRefRead(ByVal conn As IntPtr, ByVal handle As Long, ByVal buffer As Byte(), ByRef len As UInteger) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCFileRefWrite(ByVal conn As IntPtr, ByVal handle As Long, ByVal buffer As Byte(), ByVal len As UInteger) As Integer
	End Function

	<DllImport(MobileDeviceDll, CallingConvention:=CallingConvention.Cdecl)>
	Private Shared Function AFCFileRefClose(ByVal conn As IntPtr, ByVal handle As Long) As Integer
	End Function

	''' <summary>
	''' The subscribed connections: the library calls their callbacks for as long as the process runs,
	''' so they are kept from the garbage collector.
	''' </summary>
	Private Shared subscribed As New List(Of iPhone)

	''' <summary>
	''' Subscribes to the library's device notifications and to its DFU and recovery notifications.
	''' </summary>
	Private Sub CreateNewConnection()
		' Each delegate is kept in a field before native code gets it; a delegate only passed as
		' an argument could be collected while the library still calls its pointer.
		dnc = AddressOf OnDeviceNotification
		dfuConnectCallback = Sub(d) RaiseEvent DfuConnect(Me, EventArgs.Empty)
		recoveryConnectCallback = Sub(d) RaiseEvent RecoveryModeEnter(Me, EventArgs.Empty)
		dfuDisconnectCallback = Sub(d) RaiseEvent DfuDisconnect(Me, EventArgs.Empty)
		recoveryDisconnectCallback = Sub(d) RaiseEvent RecoveryModeLeave(Me, EventArgs.Empty)
		Dim notification As IntPtr
		SyncLock subscribed
			' Added before subscribing, so the instance and its delegates are reachable before the
			' library reports a phone, which may already happen during the call.
			subscribed.Add(Me)
		End SyncLock
		AMDeviceNotificationSubscribe(dnc, 0, 0, 0, notification)
		AMRestoreRegisterForDeviceNotifications(dfuConnectCallback, recoveryConnectCallback, dfuDisconnectCallback, recoveryDisconnectCallback, 0, IntPtr.Zero)
	End Sub

	''' <summary>
	''' Only Connected and Disconnected are acted on; Unknown and any other code are ignored.
	''' </summary>
	Private Sub OnDeviceNotification(ByRef info As AMDeviceNotificationCallbackInfo)
		Select Case info.msg
			Case ConnectNotificationMessage.Connected
				' hDevice is replaced even when ConnectDevice then fails, and Connect is raised
				' only when every step of it succeeded.
				hDevice = info.dev
				If ConnectDevice() Then RaiseEvent Connect(Me, New ConnectEventArgs(info))
			Case ConnectNotificationMessage.Disconnected
				' Cleared before the events so a handler reading the flag already sees the phone
				' as gone; Version and ModelNumber still hold the last connection's values.
				connected = False
				RaiseEvent Disconnect(Me, New ConnectEventArgs(info))
				RaiseEvent ConnectStateNotify(Me, New DisNotificationMessage(ConnectMode.USB, CStr(info.msg), Version, "", ModelNumber))
		End Select
	End Sub

	''' <summary>
	''' Connects, checks the pairing, starts a session, reads the device's values and opens AFC.
	''' </summary>
	Private Function ConnectDevice() As Boolean
		' The order matters: pairing is checked on a connected device, values are read inside a
		' started session, and AFC comes last; any nonzero status returns False and leaves
		' connected as it was.
		If AMDeviceConnect(hDevice) <> 0 Then Return False
		_IsPaired = AMDeviceIsPaired(hDevice) <> 0
		' OrElse stops at the first failure, so an unpaired device is never validated or given a
		' session.
		If Not IsPaired OrElse AMDeviceValidatePairing(hDevice) <> 0 OrElse AMDeviceStartSession(hDevice) <> 0 Then Return False
		_UniqueDeviceID = CopyValue("UniqueDeviceID")
		_SerialNumber = CopyValue("SerialNumber")
		_Version = CopyValue("ProductVersion")
		_DeviceName = CopyValue("DeviceName")
		_DeviceType = CopyValue("ProductType")
		_ModelNumber = CopyValue("ModelNumber")
		_HardwareModel = CopyValue("HardwareModel")
		_BuildVersion = CopyValue("BuildVersion")
		_FirmwareVersion = CopyValue("FirmwareVersion")
		_BasebandVersion = CopyValue("BasebandVersion")
		_BasebandSerialNumber = CopyValue("BasebandSerialNumber")
		' Val reads the leading number and gives 0 for empty text, so a missing value becomes 0
		' instead of throwing; "123abc" would give 123.
		_BasebandGoldCertId = CLng(Val(CopyValue("BasebandGoldCertId")))
		_UniqueChipID = CLng(Val(CopyValue("UniqueChipID")))
		_DeviceClass = CopyValue("DeviceClass")
		_RegionInfo = CopyValue("RegionInfo")
		_BluetoothMAC = CopyValue("BluetoothAddress")
		_WifiMAC = CopyValue("WiFiAddress")
		_ActivationState = CopyValue("ActivationState")
		_IMEI = CopyValue("InternationalMobileEquipmentIdentity")
		_IMSI = CopyValue("InternationalMobileSubscriberIdentity")
		_ICCID = CopyValue("IntegratedCircuitCardIdentity")
		_PhoneNumber = CopyValue("PhoneNumber")
		' sockAFC receives the service connection that the next line opens as hAFC, the connection
		' every method in the AFC region uses.
		If AMDeviceStartService(hDevice, CFConverter.StringToCFString("com.apple.afc"), sockAFC, IntPtr.Zero) <> 0 Then Return False
		If AFCConnectionOpen(sockAFC, 0, hAFC) <> 0 Then Return False
		connected = True
		Return True
	End Function

	Private Function CopyValue(ByVal key As String) As String
		Return CFConverter.CFStringToString(AMDeviceCopyValue(hDevice, IntPtr.Zero, CFConverter.StringToCFString(key)))
	End Function

#Region "AFC"
	''' <summary>
	''' The file's AFC values (st_size, st_ifmt, ...), or Nothing when the phone has no such path.
	''' </summary>
	Friend Function GetFileInfo(ByVal path As String) As iPhoneFileInfo
		Dim hInfo, key, value As IntPtr
		' Any nonzero status, not only a missing path, gives Nothing, which Exists reads as
		' absent.
		If AFCFileInfoOpen(hAFC, path, hInfo) <> 0 Then Return Nothing
		Dim info As New iPhoneFileInfo(path)
		' Pairs are read until the call fails or returns a Zero key; the info handle is closed on
		' this path only, after a successful open.
		While AFCKeyValueRead(hInfo, key, value) = 0 AndAlso key <> IntPtr.Zero
			info.AddInfo(Marshal.PtrToStringAnsi(key), Marshal.PtrToStringAnsi(value))
		End While
		AFCKeyValueClose(hInfo)
		Return info
	End Function

	Friend Function Exists(ByVal path As String) As Boolean
		Return GetFileInfo(path) IsNot Nothing
	End Function

	''' <summary>
	''' The names (not full paths) of the directories or of the files in path.
	''' </summary>
	Friend Function GetEntries(ByVal path As String, ByVal directories As Boolean) As String()
		' A directory that cannot be opened gives an empty array, the same as an empty directory.
		Dim hDir, name As IntPtr
		Dim names As New List(Of String)
		If AFCDirectoryOpen(hAFC, path, hDir) <> 0 Then Return names.ToArray()
		While AFCDirectoryRead(hAFC, hDir, name) = 0 AndAlso name <> IntPtr.Zero
			Dim entry As String = Marshal.PtrToStringAnsi(name)
			' The trim avoids a doubled slash: "/a/" and entry "b" give "/a/b"; each entry costs
			' one more GetFileInfo call to learn whether it is a directory.
			If entry <> "." AndAlso entry <> ".." AndAlso GetFileInfo(path.TrimEnd("/"c) & "/" & entry).IsDirectory = directories Then names.Add(entry)
		End While
		AFCDirectoryClose(hAFC, hDir)
		Return names.ToArray()
	End Function

	Friend Function CreateDirectory(ByVal path As String) As Boolean
		Return AFCDirectoryCreate(hAFC, path) = 0
	End Function

	Friend Function DeleteFile(ByVal path As String) As Boolean
		Return AFCRemovePath(hAFC, path) = 0
	End Function

	''' <summary>
	''' Deletes the directory (with what it holds when recursive), raising iPhoneDirectoryOrFileDeleting
	''' before and iPhoneDirectoryOrFileDeleted after each directory.
	''' </summary>
	Friend Function DeleteDirectory(ByVal path As String, ByVal recursive As Boolean) As Boolean
		' Deleting is raised for every directory, nested ones included through the recursion;
		' files raise no event and their results are not checked.
		RaiseEvent iPhoneDirectoryOrFileDeleting(Me, New iPhoneDirectoryOrFileDeletingEventArgs(path, True, False))
		If recursive Then
			' "/a" and "/a/" both become "/a/", so names join with exactly one slash.
			Dim dir As String = path.TrimEnd("/"c) & "/"
			For Each f As String In GetEntries(path, False)
				DeleteFile(dir & f)
			Next
			' Files go first, then each sub-directory recursively, so the directory holds nothing
			' by the time it is removed below.
			For Each d As String In GetEntries(path, True)
				DeleteDirectory(dir & d, True)
			Next
		End If
		' Without recursive only this removal is tried, and success reports it alone, not the
		' deletion of the contents.
		Dim success As Boolean = AFCRemovePath(hAFC, path) = 0
		RaiseEvent iPhoneDirectoryOrFileDeleted(Me, New iPhoneDirectoryOrFileDeletedEventArgs(path, True, success, Nothing))
		Return success
	End Function

	Friend Function ReadAllBytes(ByVal path As String) As Byte()
		Dim hFile As Long
		If AFCFileRefOpen(hAFC, path, AFC_FOPEN_RDONLY, hFile) <> 0 Then Throw New FileNotFoundException("Not on the phone", path)
		Dim result As New MemoryStream
		Dim buffer(DataTransfer_Buffer_Size - 1) As Byte
		Dim len As UInteger
		Try
			Do
				' Reset on each pass because the read overwrites len with the count it returned.
				len = CUInt(buffer.Length)
				If AFCFileRefRead(hAFC, hFile, buffer, len) <> 0 Then Throw New IOException("Cannot read " & path)
				result.Write(buffer, 0, CInt(len))
			Loop While len > 0
		Finally
			AFCFileRefClose(hAFC, hFile)
		End Try
		Return result.ToArray()
	End Function

	Friend Sub WriteAllBytes(ByVal path As String, ByVal data As Byte())
		Dim hFile As Long
		If AFCFileRefOpen(hAFC, path, AFC_FOPEN_WRONLY, hFile) <> 0 Then Throw New IOException("Cannot write " & path)
		Try
			' With a buffer size of 10, 25 bytes give offsets 0, 10 and 20 and chunks of 10, 10
			' and 5; empty data runs no pass and leaves an empty file.
			For offset As Integer = 0 To data.Length - 1 Step DataTransfer_Buffer_Size
				Dim chunk(Math.Min(DataTransfer_Buffer_Size, data.Length - offset) - 1) As Byte
				Array.Copy(data, offset, chunk, 0, chunk.Length)
				If AFCFileRefWrite(hAFC, hFile, chunk, CUInt(chunk.Length)) <> 0 Then Throw New IOException("Cannot write " & path)
			Next
		Finally
			AFCFileRefClose(hAFC, hFile)
		End Try
	End Sub

	Friend Sub Download(ByVal sourceName As String, ByVal destName As String)
		' The phone's file is read completely before the local file is created, so a failed read
		' leaves no local file.
		File.WriteAllBytes(destName, ReadAllBytes(sourceName))
	End Sub
#End Region
End Class
