''' <summary>
''' Holds one repository's details: text URLs and descriptive strings, an Integer type, a Long row
''' id and two flags. Every property is write-only and only stores its value in the matching private
''' field, so callers can fill an instance but the class gives nothing back.
''' </summary>
Public Class Repository
    Private m_aPTCachedPackagesURL As String
    Private m_aPTCachedReleaseURL As String
    Private m_aPTDownloadBaseURL As String
    Private m_category As String
    Private m_contact As String
    Private m_description As String
    Private m_iconURL As String
    Private m_infoURL As String
    Private m_lastUpdateError As Boolean
    Private m_islock As Boolean
    Private m_maintaner As String
    Private m_name As String
    Private m_type As Integer
    Private m_rowid As Long
    Private m_uRL As String

    ''' <summary>
    ''' No property has a getter, so a value set here cannot be read back through the class.
    ''' </summary>
    Public WriteOnly Property APTCachedPackagesURL() As String
        Set(ByVal value As String)
            m_aPTCachedPackagesURL = value
        End Set
    End Property
    Public WriteOnly Property APTCachedReleaseURL() As String
        Set(ByVal value As String)
            m_aPTCachedReleaseURL = value
        End Set
    End Property
    Public WriteOnly Property APTDownloadBaseURL() As String
        Set(ByVal value As String)
            m_aPTDownloadBaseURL = value
        End Set
    End Property
    Public WriteOnly Property Category() As String
        Set(ByVal value As String)
            m_category = value
        End Set
    End Property
    Public WriteOnly Property Contact() As String
        Set(ByVal value As String)
            m_contact = value
        End Set
    End Property
    Public WriteOnly Property Description() As String
        Set(ByVal value As String)
            m_description = value
        End Set
    End Property
    Public WriteOnly Property IconURL() As String
        Set(ByVal value As String)
            m_iconURL = value
        End Set
    End Property
    Public WriteOnly Property InfoURL() As String
        Set(ByVal value As String)
            m_infoURL = value
        End Set
    End Property
    ''' <summary>
    ''' Both flags stay False until set.
    ''' </summary>
    Public WriteOnly Property LastUpdateError() As Boolean
        Set(ByVal value As Boolean)
            m_lastUpdateError = value
        End Set
    End Property
    Public WriteOnly Property Islock() As Boolean
        Set(ByVal value As Boolean)
            m_islock = value
        End Set
    End Property
    Public WriteOnly Property Maintaner() As String
        Set(ByVal value As String)
            m_maintaner = value
        End Set
    End Property
    Public WriteOnly Property Name() As String
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property
    ''' <summary>
    ''' A plain Integer with no range check.
    ''' </summary>
    Public WriteOnly Property Type() As Integer
        Set(ByVal value As Integer)
            m_type = value
        End Set
    End Property
    ''' <summary>
    ''' A Long here, while ndDebSourceInfo's RowId is an untyped Object.
    ''' </summary>
    Public WriteOnly Property RowID() As Long
        Set(ByVal value As Long)
            m_rowid = value
        End Set
    End Property
    Public WriteOnly Property URL() As String
        Set(ByVal value As String)
            m_uRL = value
        End Set
    End Property

End Class
