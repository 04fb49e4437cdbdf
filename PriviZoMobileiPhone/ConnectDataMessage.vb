''' <summary>
''' Carries the outcome of one transfer between the device and the PC to event handlers: a success
''' flag, the path on each side, the last error text and a numeric result code. The four-argument
''' constructor forwards to the five-argument one with result code 0, so all state is set in one
''' place. Success, both paths and the error text are read-only, while the result code can be
''' replaced after construction but not read back. The two deletion argument classes below carry one
''' path and a directory flag, plus either a cancel flag or the success and exception of the delete.
''' </summary>
Public Class DataTransferCompletedEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' These defaults matter only until a constructor runs, because every constructor path ends in
    ''' the five-argument one, which overwrites all five fields.
    ''' </summary>
    Private m_blnSuccess As Boolean = False
    Private m_fileOnPhone As String = ""
    Private m_fileOnPC As String = ""
    Private m_LastErrMsg As String = ""
    Private M_ResultCode As Integer = 0
    Public Sub New(success As Boolean, fileOnPhone As String, fileOnPC As String, LastErrMsg As String)
        ' MyClass.New calls this class's own five-argument constructor, with 0 as the result code.
        MyClass.New(success, fileOnPhone, fileOnPC, LastErrMsg, 0)
    End Sub

    ''' <summary>
    ''' Arguments are stored as given without checks, so a Nothing string passed in replaces the
    ''' empty-string default.
    ''' </summary>
    Public Sub New(success As Boolean, fileOnPhone As String, fileOnPC As String, LastErrMsg As String, ResultCode As Integer)
        m_blnSuccess = success
        m_fileOnPhone = fileOnPhone
        m_fileOnPC = fileOnPC
        m_LastErrMsg = LastErrMsg
        M_ResultCode = ResultCode
    End Sub


    Public ReadOnly Property Success() As Boolean
        Get
            Return m_blnSuccess
        End Get
    End Property

    Public ReadOnly Property fileOnPhone() As String
        Get
            Return m_fileOnPhone
        End Get
    End Property

    Public ReadOnly Property fileOnPC() As String
        Get
            Return m_fileOnPC
        End Get
    End Property

    Public ReadOnly Property LastErrMsg() As String
        Get
            Return m_LastErrMsg
        End Get
    End Property

    Public WriteOnly Property ResultCode() As Integer
        Set(value As Integer)
            M_ResultCode = value
        End Set
    End Property
End Class

Partial Public Class iPhoneDirectoryOrFileDeletingEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Has no initializer and stays Nothing until the constructor assigns it.
    ''' </summary>
    Private m_filename As String
    Private m_isDir As Boolean = False
    Private m_cancel As Boolean = False

    ''' <summary>
    ''' The caller supplies the starting cancel value; handlers can only overwrite it through the
    ''' write-only Cancel property.
    ''' </summary>
    Public Sub New(filename As String, isDir As Boolean, cancel As Boolean)
        m_filename = filename
        m_isDir = isDir
        m_cancel = cancel
    End Sub

    ''' <summary>
    ''' FileName and FullPath both return the same stored string, one typed Object and the other
    ''' untyped.
    ''' </summary>
    Public ReadOnly Property FileName() As Object
        Get
            Return m_filename
        End Get
    End Property

    Public ReadOnly Property FullPath()
        Get
            Return m_filename
        End Get

    End Property

    Public ReadOnly Property IsDir() As Object
        Get
            Return m_isDir
        End Get
    End Property

    Public WriteOnly Property Cancel()
        Set(value)
            m_cancel = value
        End Set
    End Property

End Class

Partial Public Class iPhoneDirectoryOrFileDeletedEventArgs
    Inherits System.EventArgs

    Private m_filename As String
    Private m_isDir As Boolean = False
    Private m_success As Boolean
    Private m_err As Exception

    ''' <summary>
    ''' err is passed ByRef but only read here, so the caller's variable is left unchanged.
    ''' </summary>
    Public Sub New(filename As String, isDir As Boolean, success As Boolean, ByRef err As Exception)
        m_filename = filename
        m_isDir = isDir
        m_success = success
        m_err = err
    End Sub

    Public ReadOnly Property FileName() As Object
        Get
            Return m_filename
        End Get
    End Property

    Public ReadOnly Property FullPath()
        Get
            Return m_filename
        End Get
    End Property

    ''' <summary>
    ''' Friend setters: code outside this assembly can read these values, but only code inside it
    ''' can change them after construction.
    ''' </summary>
    Public Property IsDir As Boolean
        Get
            Return m_isDir
        End Get
        Friend Set(value As Boolean)
            m_isDir = value
        End Set
    End Property


    Public Property Success As Boolean
        Get
            Return m_success
        End Get
        Friend Set(value As Boolean)
            m_success = value
        End Set
    End Property

    Public Property err As Exception
        Get
            Return m_err
        End Get
        Friend Set(value As Exception)
            m_err = value
        End Set

    End Property

End Class
