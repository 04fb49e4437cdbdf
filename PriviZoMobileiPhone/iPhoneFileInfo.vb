Imports System.IO

''' <summary>
''' iPhone文件信息（创建时间、修改时间、文件大小等）
''' </summary>
''' <remarks></remarks>
Public Class iPhoneFileInfo
	Private m_infos As Dictionary(Of String, String)
	Private m_name As String
	Private m_path As String
	Private m_isLinkToDir As Boolean = False

	Private Shared path_separators As Char() = New Char() {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}

	''' <summary>
	''' The name is what follows the last separator, with no check of the characters: a phone's
	''' file name may hold characters that Windows paths forbid.
	''' </summary>
	Public Sub New(ByVal path As String)
		Try
			Me.m_path = path
			' On Windows both '/' and '\' separate, so "/DCIM/a.jpg" gives "a.jpg".
			Me.m_name = path.Substring(path.LastIndexOfAny(path_separators) + 1)
			Me.m_infos = New Dictionary(Of String, String)
		Catch

		End Try

	End Sub

	Private Function GetInfo(ByVal strName As String) As String
		Dim strValue As String = Nothing
		m_infos.TryGetValue(strName, strValue)
		Return strValue
	End Function

	''' <summary>
	''' Dictionary.Add throws ArgumentException when the same name is added twice.
	''' </summary>
	Friend Sub AddInfo(ByVal strName As String, ByVal strValue As String)
		m_infos.Add(strName, strValue)
	End Sub


	Public ReadOnly Property Size As Long
		Get
			Return CLng(Val(GetInfo("st_size")))
		End Get
	End Property


	Public ReadOnly Property ModifyTime As DateTime

	Public ReadOnly Property CreateTime As DateTime

	Public ReadOnly Property Format As String

	Public ReadOnly Property IsDirectory As Boolean
		Get
			Return GetInfo("st_ifmt") = "S_IFDIR"
		End Get
	End Property

	Public ReadOnly Property IsLink As Boolean

	Public ReadOnly Property LinkTargetAbsolutePath As String

	Public ReadOnly Property LinkTarget As String

	Public ReadOnly Property Path As String
		Get
			Return m_path
		End Get
	End Property

	Public ReadOnly Property Name As String
		Get
			Return m_name
		End Get
	End Property

	Friend WriteOnly Property IsLinkToDir As Boolean
		Set(ByVal value As Boolean)
			m_isLinkToDir = value
		End Set
	End Property
End Class
