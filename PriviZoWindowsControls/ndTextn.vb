' Turns ndTextBase into a numeric entry box. KeyPress filters keystrokes, and every text change is
' parsed into ndTextBind. Entering the box strips thousands separators for editing, and leaving it
' rounds, formats and stores the final Decimal. Enter, Up and Down move the focus through
' AutoTabKey. All the handlers hang on ndTextBase's re-raised events, which come from m_TextBox,
' and parsing and formatting both use the invariant culture.
Imports System.ComponentModel
Imports PriviZo.Windows.Controls.Utility

Partial Public Class ndTextn : Inherits ndTextBase

  Sub New()
    AddHandler MyBase.KeyPress, AddressOf nText_KeyPress
    AddHandler MyBase.TextChanged, AddressOf nText_TextChanged
    AddHandler MyBase.GotFocus, AddressOf nText_GotFocus
    AddHandler MyBase.LostFocus, AddressOf nText_LostFocus
    AddHandler MyBase.KeyDown, AddressOf nText_KeyDown
  End Sub


#Region "自订属性"

  ''' <summary>
  ''' Starts as an Integer 0; after the first text change or focus loss it holds a Decimal.
  ''' </summary>
  Private m_TextBind As Object = 0
  Private m_CommaFg As Boolean = False
  Private m_DecCount As Integer = 2

  Enum NotKeyInCodeEnum
    None = 0
    DotNot = 1
  End Enum

  Enum RoundModeEnum
    None = 0
    Round = 1
    Round_Ceiling = 2
    Round_Floor = 3
  End Enum

  ''' <summary>
  ''' Bit values match AutoTabKey: Enter 1, Up 2, Down 4; the default EnterUpDown (7) enables all
  ''' three.
  ''' </summary>
  Enum AutoTabType
    Enter = 1
    Up = 2
    Down = 4
    EnterUp = Enter + Up
    EnterDown = Enter + Down
    UpDown = Up + Down
    EnterUpDown = Enter + Up + Down
  End Enum

  Enum ReadOnlyType
    Normal = 0
    [ReadOnly] = 1
    Disabled = 2
  End Enum

  Private m_SelMark As Boolean = True

  Private m_MaxLength As Integer = 15

  Private m_ReadOnly As ReadOnlyType = ReadOnlyType.Normal

  Private m_AutoTab As AutoTabType = AutoTabType.EnterUpDown

  Private m_OriginalStart As Integer = 0
  <Category("PriviZo 属性"), Description("当数值为0时，是否要显示。"), DefaultValue(True)>
  Public ReadOnly Property ndShowZore() As Boolean
    Get
      Return m_ShowZero
    End Get
  End Property
  Private m_ShowZero As Boolean = True

  <DefaultValue(True), Category("PriviZo 属性"), Description("该数值是否可以输入负数。")>
  Public WriteOnly Property ndMinus() As Boolean
    Set(ByVal Value As Boolean)
      m_Minus = Value
    End Set
  End Property
  Private m_Minus As Boolean = True

  Private m_KeysFunType As NotKeyInCodeEnum = NotKeyInCodeEnum.None
  <DefaultValue(GetType(NotKeyInCodeEnum), "None"), Category("PriviZo 属性"), Description("不可以输入的字符")>
  Public WriteOnly Property ndKeysFunType() As NotKeyInCodeEnum
    Set(ByVal Value As NotKeyInCodeEnum)
      m_KeysFunType = Value
    End Set
  End Property

  Private m_RoundMode As RoundModeEnum = RoundModeEnum.None
  <Category("PriviZo 属性"), Description("设定与取得进位方式。"), DefaultValue(GetType(RoundModeEnum), "None")>
  Public WriteOnly Property ndRoundMode() As RoundModeEnum
    Set(ByVal Value As RoundModeEnum)
      m_RoundMode = Value
    End Set
  End Property

  Public ReadOnly Property ndReadOnly() As ReadOnlyType
    Get
      Return m_ReadOnly
    End Get

  End Property

#End Region

  <Category("PriviZo 属性"), DefaultValue(False), Description("千位符号。")>
  Public WriteOnly Property ndCommaFg() As Boolean
    Set(ByVal Value As Boolean)
      m_CommaFg = Value
    End Set
  End Property

  <Description("小数位数。"), Category("PriviZo 属性"), DefaultValue(2)>
  Public Property ndDecimalCount() As Integer
    Get
      Return m_DecCount
    End Get
    Set(ByVal Value As Integer)
      m_DecCount = Value
    End Set
  End Property

  <Category("PriviZo 属性"), Description("取得焦点时是否选取全部内容")>
  Public WriteOnly Property ndSelMark() As Boolean
    Set(ByVal Value As Boolean)
      m_SelMark = Value
    End Set
  End Property

  Public WriteOnly Property ndAutoTab() As AutoTabType
    Set(ByVal Value As AutoTabType)
      m_AutoTab = Value
    End Set
  End Property

  Public WriteOnly Property ndMaxLength() As Integer
    Set(ByVal Value As Integer)
      m_MaxLength = Value
    End Set
  End Property


  Public ReadOnly Property ndTextBind() As Object
    Get
      Return m_TextBind
    End Get
  End Property


  Private Sub nText_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
    m_OriginalStart = SelectionStart
  End Sub

  ''' <summary>
  ''' Lets through digits, one decimal point (none under DotNot) and a leading minus (when
  ''' ndMinus), up to ndMaxLength characters; control keys always pass.
  ''' </summary>
  Private Sub nText_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    If Char.IsControl(e.KeyChar) Then Return
    ' rest is the text as it will be once the typed character replaces the selection. For example,
    ' "12.5" with ".5" selected leaves "12", so a point is allowed again.
    Dim rest As String = m_TextBox.Text.Remove(m_TextBox.SelectionStart, m_TextBox.SelectionLength)
    Dim ok As Boolean = Char.IsDigit(e.KeyChar)
    If e.KeyChar = "."c Then ok = m_KeysFunType <> NotKeyInCodeEnum.DotNot AndAlso Not rest.Contains(".")
    If e.KeyChar = "-"c Then ok = m_Minus AndAlso m_TextBox.SelectionStart = 0 AndAlso Not rest.Contains("-")
    ' With the default 15, a rest of 15 characters blocks even a valid digit.
    e.Handled = Not ok OrElse rest.Length >= m_MaxLength
  End Sub

  Private Sub nText_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    ' Keeps ndTextBind in step with every edit; text that doesn't parse gives 0.
    m_TextBind = ParseValue()
  End Sub

  ''' <summary>
  ''' On entering, the thousands separators go so the number can be edited.
  ''' </summary>
  Private Sub nText_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    ' Setting Text raises TextChanged, which parses the same value again; SelectAll comes after it
    ' so the selection covers the stripped text.
    Me.Text = Me.Text.Replace(",", "")
    If m_SelMark Then Me.SelectAll()
  End Sub

  ''' <summary>
  ''' On leaving, the value is rounded by ndRoundMode to ndDecimalCount places (None keeps it as
  ''' typed in ndTextBind) and shown with that many places, with separators when ndCommaFg and
  ''' empty for zero unless ndShowZore.
  ''' </summary>
  Private Sub nText_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim v As Decimal = RoundValue(ParseValue())
    If v = 0 AndAlso Not m_ShowZero Then
      Me.Text = ""
    Else
      ' Example: 1234.565 with Round and 2 places becomes 1234.57, shown as "1,234.57" with
      ' ndCommaFg and as "1234.57" without it.
      Me.Text = v.ToString(If(m_CommaFg, "N", "F") & m_DecCount, Globalization.CultureInfo.InvariantCulture)
    End If
    ' This has to follow the Text assignment, whose TextChanged sets ndTextBind from the formatted
    ' text; v then replaces it, so an unrounded value survives under None.
    m_TextBind = v
  End Sub

  Private Sub nText_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Me.AutoTabKey(m_AutoTab, e)
  End Sub

  Private Function ParseValue() As Decimal
    Dim v As Decimal = 0
    ' Commas are dropped first; empty text or a lone minus fails to parse and leaves 0.
    Decimal.TryParse(Me.Text.Replace(",", ""), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, v)
    Return v
  End Function

  Private Function RoundValue(ByVal v As Decimal) As Decimal
    Dim f As Decimal = CDec(Math.Pow(10, m_DecCount))
    Select Case m_RoundMode
      Case RoundModeEnum.Round
        ' Midpoints go away from zero: 2.345 becomes 2.35, not the banker's 2.34.
        Return Math.Round(v, m_DecCount, MidpointRounding.AwayFromZero)
      Case RoundModeEnum.Round_Ceiling
        ' Example with 2 places: 1.231 becomes 123.1, then 124, then 1.24. Floor gives 1.23, and
        ' for -1.231 Floor gives -1.24, since it moves toward negative infinity.
        Return Math.Ceiling(v * f) / f
      Case RoundModeEnum.Round_Floor
        ' v * f throws OverflowException once it passes the Decimal range, which a large
        ' ndDecimalCount can cause.
        Return Math.Floor(v * f) / f
    End Select
    Return v
  End Function


End Class
