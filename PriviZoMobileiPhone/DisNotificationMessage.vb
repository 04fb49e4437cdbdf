''' <summary>
''' Records one disconnect notification: the connection mode, a notification code string, the device
''' version, the remote address and the device model. The fields are Friend, so code in the same
''' assembly can assign them directly. The parameterless constructor leaves them at their defaults,
''' and the five properties only read the fields.
''' </summary>
Public Class DisNotificationMessage
    Friend m_Version As String
    Friend m_RemoteIP As String
    Friend m_ConnectMode As ConnectMode
    Friend m_DisCode As String
    Friend m_DeviceModel As String


    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter order differs from the field order: mode, code, version, address, then model.
    ''' </summary>
    Public Sub New(connectMode As ConnectMode, disMsgCode As String, iPhoneVersion As String, remoteIP As String, deviceModel As String)
        m_ConnectMode = connectMode
        m_DisCode = disMsgCode
        m_Version = iPhoneVersion
        m_RemoteIP = remoteIP
        m_DeviceModel = deviceModel
    End Sub


    Public ReadOnly Property ConnectMode() As ConnectMode
        Get
            Return m_ConnectMode
        End Get
    End Property

    Public ReadOnly Property DisCode() As String
        Get
            Return m_DisCode
        End Get

    End Property

    Public ReadOnly Property iPhoneVersion() As String
        Get
            Return m_Version
        End Get

    End Property

    Public ReadOnly Property DeviceModel() As String
        Get
            Return m_DeviceModel
        End Get
    End Property

    Public ReadOnly Property RemoteIP As String
        Get
            Return m_RemoteIP
        End Get
    End Property


End Class
