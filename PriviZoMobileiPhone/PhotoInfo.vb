''' <summary>
''' 输入路径，用于枚举照片
''' </summary>
''' <remarks></remarks>
Public Class PhotoParameter

	Private m_Path As String = ""
	Private m_Recursion As Boolean = False

	Public Sub New(ByVal path As String)
		' Delegates with recursion set to False.
		Me.New(path, False)
	End Sub

	Public Sub New(ByVal path As String, ByVal recursion As Boolean)
		m_Path = path

		m_Recursion = recursion
	End Sub

	''' <summary>
	''' 枚举的路径
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public WriteOnly Property Path As String
		Set(ByVal value As String)
			' No getter exists, so the path set here or in the constructor cannot be read back
			' through this class.
			m_Path = value
		End Set
	End Property

	Public Property Recursion As Boolean
		Get
			Return m_Recursion
		End Get
		Set(ByVal value As Boolean)
			m_Recursion = value
		End Set
	End Property

End Class

Public Class PhotoInfo
	Private m_FilePath As String = ""
	''' <summary>
	''' Nothing for a Date gives its default, DateTime.MinValue, which the shorter constructors also
	''' pass on.
	''' </summary>
	Private m_ShootingTime As Date = Nothing
	Private m_Longitude As String = ""

	Private m_Latitude As String = ""

	''' <summary>
	''' Nothing for a Long is 0.
	''' </summary>
	Private m_FileSize As Long = Nothing

	''' <summary>
	''' 照片大小
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Private m_ImageSize As String = ""

	Public ReadOnly Property FilePath As String
		Get
			Return m_FilePath
		End Get
	End Property

	Public ReadOnly Property ShootingTime As Date
		Get
			Return m_ShootingTime
		End Get
	End Property

	Public ReadOnly Property Longitude As String
		Get
			Return m_Longitude
		End Get
	End Property

	Public ReadOnly Property Latitude As String
		Get
			Return m_Latitude
		End Get
	End Property

	Public ReadOnly Property FileSize As String
		Get
			' The Long is converted to its decimal text on return, so 2048 becomes "2048".
			Return m_FileSize
		End Get
	End Property

	Public ReadOnly Property ImageSize As String
		Get
			Return m_ImageSize
		End Get
	End Property

	Public Sub New(ByVal filePath As String)
		' Passes Nothing for size and shooting time, which arrive as 0 and DateTime.MinValue.
		Me.New(filePath, Nothing, Nothing)
	End Sub

	Public Sub New(ByVal filePath As String, ByVal fileSize As Long)
		Me.New(filePath, fileSize, Nothing)
	End Sub

	Public Sub New(ByVal filePath As String, ByVal fileSize As Long, ByVal photoShootingTime As Date)
		Me.New(filePath, fileSize, photoShootingTime, "")
	End Sub

	Public Sub New(ByVal filePath As String, ByVal fileSize As Long, ByVal photoShootingTime As Date, ByVal imageSize As String)
		' Longitude and latitude default to empty strings.
		Me.New(filePath, fileSize, photoShootingTime, imageSize, "", "")
	End Sub

	Public Sub New(ByVal filePath As String, ByVal fileSize As Long, ByVal photoShootingTime As Date, ByVal imageSize As String, ByVal strLongitude As String, ByVal strLatitude As String)
		' Replace makes one left-to-right pass: "/DCIM//a.jpg" becomes "/DCIM/a.jpg", but "a///b"
		' becomes "a//b". A Nothing filePath throws here.
		m_FilePath = filePath.Replace("//", "/")
		m_ShootingTime = photoShootingTime
		m_Longitude = strLongitude
		m_Latitude = strLatitude
		m_FileSize = fileSize
		m_ImageSize = imageSize
	End Sub
End Class
