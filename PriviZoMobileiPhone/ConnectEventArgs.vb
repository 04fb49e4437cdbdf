''' <summary>
''' Event data copied from a device notification callback record: its message and device, fixed at
''' construction and exposed read-only.
''' </summary>
Friend Class ConnectEventArgs
	Inherits EventArgs

	Private m_message As ConnectNotificationMessage
	Private m_device As Object


	Friend Sub New(ByVal cbi As AMDeviceNotificationCallbackInfo)
		Me.m_message = cbi.msg
		Me.m_device = cbi.dev
	End Sub

	Public ReadOnly Property Device() As Object
		Get
			Return Me.m_device
		End Get
	End Property

	Public ReadOnly Property Message() As ConnectNotificationMessage
		Get
			Return Me.m_message
		End Get
	End Property

End Class
