''' <summary>
''' 即将删除文件夹或者文件
''' </summary>
''' <remarks></remarks>
Partial Public Class iPhoneDirectoryOrFileDeletingEventArgs
	Inherits EventArgs

	''' <summary>
	''' Raised before a delete happens. The path and the file-or-directory flag are fixed at
	''' construction.
	''' </summary>
	Private _isFile As Boolean
	Private _path As String

	''' <summary>
	''' isFile is True for a file and False for a directory; neither value changes later.
	''' </summary>
	Public Sub New(ByVal path As String, ByVal isFile As Boolean)
		Me._path = path
		Me._isFile = isFile
	End Sub

	''' <summary>
	''' 是文件？ True:是,false：目录
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property IsFile() As Boolean
		Get
			Return Me._isFile
		End Get
	End Property

	''' <summary>
	''' 即将被删除的文件（夹）路径
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property Path() As String
		Get
			Return Me._path
		End Get
	End Property
End Class
