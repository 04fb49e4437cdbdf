''' <summary>
''' Holds a package's details as strings, plus its type and a deb uninstall-failure kind, all filled
''' through write-only properties. ToString renders them, and the install and info forms put that
''' text in their labels. Fields start empty, so an unset detail prints as its label with nothing
''' after it.
''' </summary>
Class ndSoftInfo
    Private m_name As String = ""
    Private m_version As String = ""
    Private m_identifier As String = ""
    Private m_description As String = ""
    Private m_url As String = ""
    Private m_appPath As String = ""
    Private m_appIcon As String = ""
    ''' <summary>
    ''' No initializer, so the field keeps the enum's default until SoftType is set; ToString prints
    ''' the member name.
    ''' </summary>
    Private m_softType As enmSoftType
    Private m_size As String = ""
    Private m_firmArrange As String = ""
    Private m_Essential As String = ""
    Private m_Depends As String = ""
    Private m_depended As String = ""
    ''' <summary>
    ''' Starts as Other until DebUninstallFailType is set.
    ''' </summary>
    Private m_uninstallFailType As unInstallFailType = unInstallFailType.Other

    Public WriteOnly Property Name() As String
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property
    Public WriteOnly Property Version() As String
        Set(ByVal value As String)
            m_version = value
        End Set
    End Property
    Public WriteOnly Property Identifier() As String
        Set(ByVal value As String)
            m_identifier = value
        End Set
    End Property
    Public WriteOnly Property Description() As String
        Set(ByVal value As String)
            m_description = value
        End Set
    End Property
    Public WriteOnly Property Url() As String
        Set(ByVal value As String)
            m_url = value
        End Set
    End Property

    Public WriteOnly Property AppIcon() As String
        Set(ByVal value As String)
            m_appIcon = value
        End Set
    End Property
    Public WriteOnly Property AppPath() As String
        Set(ByVal value As String)
            m_appPath = value
        End Set
    End Property
    Public WriteOnly Property SoftType() As enmSoftType
        Set(ByVal value As enmSoftType)
            m_softType = value
        End Set
    End Property
    Public WriteOnly Property Size() As String
        Set(ByVal value As String)
            m_size = value
        End Set
    End Property
    Public WriteOnly Property FirmArrange() As String
        Set(ByVal value As String)
            m_firmArrange = value
        End Set
    End Property
    Public WriteOnly Property DebEssential() As String
        Set(ByVal value As String)
            m_Essential = value
        End Set
    End Property
    ''' <summary>
    ''' DebDepends and DebDepended are Object auto-properties with their own backing fields, apart
    ''' from m_Depends and m_depended.
    ''' </summary>
    Public Property DebDepends()

    ''' <summary>
    ''' The untyped value is converted to unInstallFailType on assignment; a value that cannot
    ''' convert throws InvalidCastException.
    ''' </summary>
    Public WriteOnly Property DebUninstallFailType()
        Set(ByVal value)
            m_uninstallFailType = value
        End Set
    End Property
    Public Property DebDepended()

    ''' <summary>
    ''' The information as the forms show it, one field a line.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Only name, version, identifier, size, type and description appear, joined by CRLF: with
        ' name Foo and version 1.0 the text starts "Name: Foo", then "Version: 1.0" on the next
        ' line.
        Return "Name: " & m_name & vbCrLf & "Version: " & m_version & vbCrLf & "Identifier: " & m_identifier & vbCrLf &
            "Size: " & m_size & vbCrLf & "Type: " & m_softType.ToString() & vbCrLf & "Description: " & m_description
    End Function
End Class
