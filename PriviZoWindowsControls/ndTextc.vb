' A text field built on ndTextBase that wires its own focus, text and key handlers in the
' constructor. Gaining focus selects all text when ndSelMark is on, and losing focus clears the
' selection length. Every text change copies Text into m_TextBind, which ndTextBind also writes
' through to Text, so the two stay equal. KeyDown hands the key to AutoTabKey with the ndAutoTab
' flags, and KeyPress refuses characters past ndMaxLength.
Imports System.ComponentModel

Partial Public Class ndTextc
    Inherits ndTextBase

    Private m_TextBind As String = "" '用于实现数据绑定
    Private m_SelMark As Boolean = True '实现取得焦点时全选
    Private m_ReadOnly As ReadOnlyType = ReadOnlyType.Normal '是否只读
    Private m_AutoTab As AutoTabType = AutoTabType.EnterUpDown '是否自动切换，一般用于确认框
    ''' <summary>
    ''' Default 256. Only typed characters are checked against it, in KeyPress.
    ''' </summary>
    Private m_MaxLength As Integer = 256 '最大输入长度

    ''' <summary>
    ''' Bit flags combined with Or; for example, EnterUpDown is 1 Or 2 Or 4, which is 7.
    ''' </summary>
    Public Enum AutoTabType
        Enter = 1
        Up = 2
        Down = 4

        EnterUp = Enter Or Up
        EnterDown = Enter Or Down
        UpDown = Up Or Down
        EnterUpDown = Enter Or Up Or Down
    End Enum
    Public Enum ReadOnlyType
        Normal = 0
        [ReadOnly] = 1
        Disabled = 2
    End Enum

    Public Sub New()
        AddHandler LostFocus, AddressOf ndTextc_LostFocus
        AddHandler TextChanged, AddressOf ndTextc_TextChanged
        AddHandler GotFocus, AddressOf ndTextc_GotFocus
        AddHandler KeyDown, AddressOf ndTextc_KeyDown
        AddHandler KeyPress, AddressOf ndTextc_KeyPress
    End Sub

    Public ReadOnly Property ndReadOnly As ReadOnlyType
        Get
            Return Me.m_ReadOnly
        End Get
    End Property

    <Description("取得焦点时是否选取全部内容"), _
    Category("PriviZo 属性")> _
    Public WriteOnly Property ndSelMark As Boolean
        Set(ByVal value As Boolean)
            Me.m_SelMark = value
        End Set
    End Property


    Public WriteOnly Property ndAutoTab As AutoTabType
        Set(ByVal value As AutoTabType)
            Me.m_AutoTab = value
        End Set
    End Property

    Public WriteOnly Property ndMaxLength As Integer
        Set(ByVal value As Integer)
            Me.m_MaxLength = value
        End Set
    End Property

    Public Property ndTextBind As String
        Get
            Return Me.m_TextBind
        End Get
        Set(ByVal value As String)
            Me.m_TextBind = value
            ' Text's change handler copies the value back, so m_TextBind matches Text afterwards.
            Me.Text = value
        End Set
    End Property

    Private Sub ndTextc_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        If Me.m_SelMark Then Me.SelectAll()
    End Sub

    Private Sub ndTextc_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' A zero length drops any selection left from the select-all on focus.
        Me.SelectionLength = 0
    End Sub

    Private Sub ndTextc_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.m_TextBind = Me.Text
    End Sub

    Private Sub ndTextc_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Me.AutoTabKey(Me.m_AutoTab, e)
    End Sub

    ''' <summary>
    ''' A typed character that would pass ndMaxLength is refused; control keys pass.
    ''' </summary>
    Private Sub ndTextc_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Example: with ndMaxLength 256 and 256 characters, a selection of 3 leaves 253, so the
        ' key passes and replaces the selection. With no selection, 256 is not below 256, so the
        ' key is refused.
        If Not Char.IsControl(e.KeyChar) AndAlso m_TextBox.TextLength - m_TextBox.SelectionLength >= Me.m_MaxLength Then
            e.Handled = True
        End If
    End Sub

    Shared Sub New()
        Startup()
    End Sub

End Class
