''' <summary>
''' Holds a package source's name, user flag, location, package URL, row id and a Repository tag,
''' set through properties that store values but do not return them.
''' </summary>
Class ndDebSourceInfo
    Private m_name As String = ""
    Private m_blnUser As Boolean = False
    Private m_location As String = ""
    Private m_pkgurl As String = ""
    Private m_RowId As String = ""

    Private m_Tag As Repository = Nothing

    Public WriteOnly Property Name() As String
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property
    Public WriteOnly Property BlnUser() As Boolean
        Set(ByVal value As Boolean)
            m_blnUser = value
        End Set
    End Property
    Public WriteOnly Property Location() As String
        Set(ByVal value As String)
            m_location = value
        End Set
    End Property
    ''' <summary>
    ''' Untyped auto-properties are Object and keep their own backing fields, apart from m_pkgurl
    ''' and m_RowId.
    ''' </summary>
    Public Property Pkgurl()
    Public Property RowId()
    ''' <summary>
    ''' The value is converted to Repository on assignment, so anything but a Repository or Nothing
    ''' throws InvalidCastException.
    ''' </summary>
    Public WriteOnly Property Tag()
        Set(ByVal value)
            m_Tag = value
        End Set
    End Property
End Class
