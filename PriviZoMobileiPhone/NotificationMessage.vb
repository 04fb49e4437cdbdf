''' <summary>
''' Pairs a connect notification with the connection mode, device version and remote address it
''' arrived with. The four fields are private and are assigned only in the constructor, so an
''' instance does not change after it is built.
''' </summary>
Public Class NotificationMessage

    ''' <summary>
    ''' Values are stored as given with no checks, so Nothing is accepted for any argument.
    ''' </summary>
    Public Sub New(connectMode As ConnectMode, connectNotification As ConnectNotificationMessage, iPhoneVersion As String, remoteIP As String)
        Me.m_ConnectMode = connectMode
        Me.m_msg = connectNotification
        Me.m_Version = iPhoneVersion
        Me.m_RemoteIP = remoteIP
    End Sub

    Private m_Version As String
    Private m_RemoteIP As String
    Private m_ConnectMode As ConnectMode
    Private m_msg As ConnectNotificationMessage

    Public ReadOnly Property ConnectMode() As ConnectMode
        Get
            Return m_ConnectMode
        End Get
    End Property

    Public ReadOnly Property Message() As ConnectNotificationMessage

        Get
            Return m_msg
        End Get

    End Property

    Public ReadOnly Property iPhoneVersion() As String
        Get
            Return m_Version
        End Get

    End Property

    Public ReadOnly Property RemoteIP As String
        Get
            Return m_RemoteIP
        End Get
    End Property


End Class
