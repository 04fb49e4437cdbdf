''' <summary>
''' app属性信息
''' </summary>
''' <remarks></remarks>
Public Class AttributeInfo
	Private m_AppFile As String = ""

	Private m_Owner As String = ""


	''' <summary>
	''' APP 文件
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property AppFile As String
		Get
			Return m_AppFile
		End Get
	End Property

	Public ReadOnly Property Owner As String
		Get
			Return m_Owner
		End Get
	End Property

	Public ReadOnly Property Attribute As String
		Get
			Return m_Attribute
		End Get
	End Property

	''' <summary>
	''' Stores all three values as passed, with no checks. Every property is read-only, so an
	''' instance never changes after construction.
	''' </summary>
	Public Sub New(ByVal appFile As String, ByVal owner As String, ByVal attribute As String)
		m_AppFile = appFile
		m_Owner = owner
		m_Attribute = attribute
	End Sub

	''' <summary>
	''' This field is declared after the constructor, but its initializer still runs before the
	''' constructor body, so the attribute argument overwrites this default.
	''' </summary>
	Private m_Attribute As String = ""
End Class
