Imports System.Runtime.InteropServices

''' <summary>
''' How the phone is reached: by cable through Apple's MobileDevice library, or over Wi-Fi.
''' </summary>
Public Enum ConnectMode
	USB
	WIFI
End Enum

''' <summary>
''' The notification codes that Apple's library hands to a device notification callback.
''' </summary>
Public Enum ConnectNotificationMessage
	Connected = 1
	Disconnected = 2
	Unknown = 3
End Enum

''' <summary>
''' The native structure a device notification callback receives: the device and the code.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Friend Structure AMDeviceNotificationCallbackInfo
	Public dev As IntPtr
	Public msg As ConnectNotificationMessage
End Structure

<UnmanagedFunctionPointer(CallingConvention.Cdecl)>
Friend Delegate Sub DeviceNotificationCallback(ByRef callback_info As AMDeviceNotificationCallbackInfo)

<UnmanagedFunctionPointer(CallingConvention.Cdecl)>
Friend Delegate Sub DeviceRestoreNotificationCallback(ByVal device As IntPtr)

Friend Delegate Sub ConnectEventHandler(ByVal sender As Object, ByVal args As ConnectEventArgs)
Public Delegate Sub DisConnectEventHandler(ByVal sender As Object, ByVal e As DisNotificationMessage)
Public Delegate Sub iPhoneConnectEventHandler(ByVal sender As Object, ByVal e As NotificationMessage)
Public Delegate Sub StoryRuningProgressHandler(ByVal sender As Object, ByVal e As StoryRuningProgressEventArgs)
Public Delegate Sub DataTransferDelegate(ByVal sender As Object, ByVal e As StoryRuningProgressEventArgs)
Public Delegate Sub DataTransferCompletedDelegate(ByVal sender As Object, ByVal e As DataTransferCompletedEventArgs)
