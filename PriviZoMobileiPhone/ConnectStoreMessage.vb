''' <summary>
''' Holds two event argument classes for a running store operation. The first reports progress as a
''' completed and a total size, both Long, plus a message text. The second reports the final
''' outcome. The progress class can be built empty and filled through its write-only setters, or
''' filled in one step by its three-argument constructor. The completion class has the same shape as
''' DataTransferCompletedEventArgs, and its four-argument constructor forwards with result code 0.
''' </summary>
Public Class StoryRuningProgressEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' Starts False and is changed only through the write-only Cancel setter.
    ''' </summary>
    Private m_cancel As Boolean = False

    Private m_totalSize As Long
    Private m_completeSize As Long

    Private txt As String

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The argument order is completed size first and total second, which is the reverse of the
    ''' field order; since both are Long, swapped arguments still compile.
    ''' </summary>
    Public Sub New(completeSize As Long, totalSize As Long, msg As String)
        m_totalSize = totalSize
        m_completeSize = completeSize
        txt = msg
    End Sub

    Public WriteOnly Property TotalSize() As Long
        Set(value As Long)
            m_totalSize = value
        End Set

    End Property

    Public WriteOnly Property CompleteSize() As Long
        Set(value As Long)
            m_completeSize = value
        End Set
    End Property

    Public WriteOnly Property Message As String
        Set(value As String)
            txt = value
        End Set

    End Property

    Public WriteOnly Property Cancel() As Boolean
        Set(value As Boolean)
            m_cancel = value
        End Set
    End Property

End Class
Public Class StoryCompletedEventArgs
    Inherits System.EventArgs
    Private m_blnSuccess As Boolean = False
    Private m_fileOnPhone As String = ""
    Private m_fileOnPC As String = ""
    Private m_LastErrMsg As String = ""
    Private M_ResultCode As Integer = 0
    Public Sub New(success As Boolean, fileOnPhone As String, fileOnPC As String, LastErrMsg As String)
        ' Forwards to the five-argument constructor, passing 0 as the result code.
        MyClass.New(success, fileOnPhone, fileOnPC, LastErrMsg, 0)
    End Sub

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
