''' <summary>
''' Holds the state of a network connection to a phone: remote IP, version text and a connected
''' flag, each exposed read-only. It also has a Windows Forms timer, an integer handle, and events
''' for connection and file deletion. Three return codes name success, a failed connection and a
''' wrong password.
''' </summary>
Friend Class iPhoneWifi

#Region "返回码"
	Const ND_ERROR_SUCCESS As Integer = 0
	Const ND_ERROR_CANNOT_CONNECT As Integer = 1
	Const ND_ERROR_PSW_ERROR As Integer = 2
#End Region

	Private m_IP As String = ""
	Private m_Version As String = ""
	Private m_connected As Boolean = False
	Private iPhoneHandle As Integer = 0


	Private WithEvents m_Timer As System.Windows.Forms.Timer

	Public Event Connect As iPhoneConnectEventHandler
	Friend Event iPhoneDirectoryOrFileDeleting As EventHandler(Of iPhoneDirectoryOrFileDeletingEventArgs)
	Friend Event iPhoneDirectoryOrFileDeleted As EventHandler(Of iPhoneDirectoryOrFileDeletedEventArgs)


	Public ReadOnly Property IsConnected() As Boolean
		Get
			Return m_connected
		End Get
	End Property
	Public ReadOnly Property RemoteIP() As String
		Get
			Return m_IP
		End Get
	End Property
	Public ReadOnly Property iPhoneVersion() As String
		Get
			Return m_Version
		End Get
	End Property
End Class
