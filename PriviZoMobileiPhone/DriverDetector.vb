''' <summary>
''' The driver detector's types that iPhone names: the message window, the detected driver and its kind.
''' </summary>
Namespace Global.DriverDetector
	Friend Class MSG_X
	End Class

	Friend Class DriverInfo
		Public DriverType As DriverType
	End Class

	Friend Enum DriverType
		Unknown
	End Enum
End Namespace
