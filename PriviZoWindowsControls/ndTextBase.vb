' Builds a composite text box: an inner m_TextBox plus up to three side buttons and a "more"
' button, laid out on each Resize and framed by OnPaint. Most text members pass straight through
' to m_TextBox. Its focus, key, mouse and text events are re-raised with this control as sender,
' so subclasses such as ndTextn subscribe to this class's events rather than to the inner box.
' Clicks on the side buttons surface as ndButtonClick, with ndClickButton naming the button.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

Imports PriviZo.Windows.Controls.Utility

Public Class ndTextBase

#Region "自定属性"

  Public Enum ndButtonDateFunEnum
    None = 0
    Button1 = 1
    Button2 = 2
    Button3 = 3
  End Enum

  ''' <summary>
  ''' Chooses what OnPaint draws around the control; None draws nothing, because OnPaint's Select
  ''' has no case for it.
  ''' </summary>
  Public Enum ndBorderStyle
    None = 0
    FixedSingle = 1
    Fixed3D = 2
    FixedLine = 3
  End Enum

#End Region

  Dim m_Graphics As Graphics
  Dim m_SideWidth As Integer = 4
  ''' <summary>
  ''' Outer colour, used for the FixedSingle frame, Fixed3D's outer rectangle and the FixedLine
  ''' underline.
  ''' </summary>
  Dim m_ndBRColor1 As Color = Color.RoyalBlue
  ''' <summary>
  ''' Inner colour, drawn only under Fixed3D.
  ''' </summary>
  Dim m_ndBRColor2 As Color = Color.Orange

  ''' <summary>
  ''' Images for the three side buttons; Resize copies them onto the enabled buttons, and button 1
  ''' falls back to the NDDate resource when its image is Nothing.
  ''' </summary>
  Dim m_ndButtonImg1 As Image
  Dim m_ndButtonImg2 As Image
  Dim m_ndButtonImg3 As Image

  Dim m_ndButton1 As Boolean
  Dim m_ndButton2 As Boolean
  Dim m_ndButton3 As Boolean

  Public Sub New()
    InitializeComponent()
    ' These subscribe through MyBase because this class declares events of the same names, which
    ' hide the base ones; the handlers re-raise them with Me as sender.
    AddHandler MyBase.GotFocus, AddressOf ndTextBase_GotFocus
    AddHandler MyBase.Validated, AddressOf ndTextBase_Validated
    AddHandler MyBase.Validating, AddressOf ndTextBase_Validating
    AddHandler MyBase.VisibleChanged, AddressOf ndTextBase_VisibleChanged
  End Sub

#Region "自定事件"

  ''' <summary>
  ''' These events hide the base Control events of the same names. The handlers at the end of the
  ''' class raise them, mostly from m_TextBox, and always pass this control as sender.
  ''' </summary>
  Event GotFocus(ByVal sender As Object, ByVal e As EventArgs) ' 控制项收到焦点时


  Event KeyDown(ByVal sender As Object, _
     ByVal e As KeyEventArgs) ' 控制项有焦点且已按下键时

  Event KeyPress(ByVal sender As Object, _
     ByVal e As KeyPressEventArgs) ' 控制项有焦点且已按下并放开某个键时

  Event KeyUp(ByVal sender As Object, _
     ByVal e As KeyEventArgs) ' 控制项有焦点且已放开某个键时

  Event LostFocus(ByVal sender As Object, ByVal e As EventArgs) ' 控制项失去焦点时

  Event MouseDown(ByVal sender As Object, _
     ByVal e As MouseEventArgs) ' 控制项有焦点且按下滑鼠按钮时

  Event TextChanged(ByVal sender As Object, _
     ByVal e As EventArgs) ' 在修改文字方块控制项的 "Text" 时

  Event Validated(ByVal sender As Object, ByVal e As EventArgs) ' 在要求确认控制项已完成时

  Event Validating(ByVal sender As Object, _
     ByVal e As CancelEventArgs) ' 在控制项要求确认到期时

  Event VisibleChanged(ByVal sender As Object, _
     ByVal e As EventArgs) ' 在没有选择控制项的时候，如果 Visible 属性值更改，会发生这个事件

  ''' <summary>
  ''' Raised only from m_TextBox's DoubleClick, so double-clicks on the buttons or the border don't
  ''' raise it.
  ''' </summary>
  Event DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

#End Region

  ''' <summary>
  ''' Lays out one row: the text box from the left, then the enabled buttons in the order 1, 2, 3,
  ''' more. Each button is a square 80% of the height, and a quarter of the height is left as margin
  ''' at both ends.
  ''' </summary>
  Sub ndTextBase_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    Dim WidthB As Integer = 0
    Dim Count As Integer = 0

    If Me.Size.Height > 0 Then
      ' Every slot below is measured, stepped and centred with m_Button1's size, so the other
      ' buttons take the same size.
      m_Button1.Size = New Drawing.Size(CInt(Me.Size.Height * 0.8), CInt(Me.Size.Height * 0.8))
      m_Button2.Size = m_Button1.Size
      m_Button3.Size = m_Button1.Size
      m_ButtonMore.Size = m_Button1.Size
      m_Button1.Visible = Me.ndButton1
      m_Button2.Visible = Me.ndButton2
      m_Button3.Visible = Me.ndButton3
      m_ButtonMore.Visible = Me.ndButtonMore

      ' WidthB totals the enabled buttons' widths so the text box can leave exactly that much
      ' room.
      If Me.ndButton1 = True Then
        WidthB += m_Button1.Size.Width
        Me.m_Button1.Image = m_ndButtonImg1
        Count += 1
      Else
        Me.m_Button1.Image = Nothing
      End If

      If Me.ndButton2 = True Then
        WidthB += m_Button1.Size.Width
        Me.m_Button2.Image = m_ndButtonImg2
        Count += 1
      Else
        Me.m_Button2.Image = Nothing
      End If

      If Me.ndButton3 = True Then
        WidthB += m_Button1.Size.Width
        Me.m_Button3.Image = m_ndButtonImg3
        Count += 1
      Else
        Me.m_Button3.Image = Nothing
      End If

      If Me.ndButtonMore = True Then
        WidthB += m_Button1.Size.Width
        Count += 1
      End If

      ' The divisions give Doubles, which are rounded when stored. Example: Height 24, Width 200,
      ' buttons 1 and 3 on: buttons are CInt(19.2) = 19 wide, WidthB = 38, and the text box gets
      ' Left 6 and Width 200 - 12 - 38 = 150.
      Me.m_TextBox.Left = Me.Height / 4
      Me.m_TextBox.Width = Me.Width - Me.Height / 2 - WidthB
      Me.m_TextBox.Top = Me.Height / 2 - Me.m_TextBox.Height / 2

      ' This equals the text box's right edge (Left + Width), so the first button sits flush
      ' against it. In the example that is 156: button 1 goes at 156 and button 3 at 175, leaving
      ' 6 pixels on the right to match the left margin.
      Dim nextLeft As Integer = Me.m_TextBox.Width + Me.Height / 4
      If Me.ndButton1 = True Then
        Me.m_Button1.Left = nextLeft
        nextLeft = nextLeft + Me.m_Button1.Width
        ' Without its own image, button 1 shows the NDDate resource, replacing the Nothing
        ' assigned above.
        If Me.ndButtonImg1 Is Nothing Then
          Me.m_Button1.Image = Global.PriviZo.Windows.Controls.My.Resources.NDDate
        End If
      Else
        Me.m_Button1.Image = Nothing
      End If

      ' Buttons 2 and 3 step by m_Button1's width, which equals theirs after the sizing above.
      If Me.ndButton2 = True Then
        Me.m_Button2.Left = nextLeft
        nextLeft = nextLeft + Me.m_Button1.Width
      End If

      If Me.ndButton3 = True Then
        Me.m_Button3.Left = nextLeft
        nextLeft = nextLeft + Me.m_Button1.Width
      End If

      If Me.ndButtonMore = True Then
        Me.m_ButtonMore.Left = nextLeft

      End If

      ' Every button is centred vertically using the shared size, including hidden ones.
      m_Button1.Top = Me.Height / 2 - m_Button1.Size.Height / 2
      m_Button2.Top = Me.Height / 2 - m_Button1.Size.Height / 2
      m_Button3.Top = Me.Height / 2 - m_Button1.Size.Height / 2
      m_ButtonMore.Top = Me.Height / 2 - m_Button1.Size.Height / 2


    End If
  End Sub

#Region "自定属性"

  ''' <summary>
  ''' Plain auto-properties: toggling a button shows only after the next Resize sets visibility,
  ''' images and positions again.
  ''' </summary>
  <DefaultValue(False), Category("PriviZo 属性"), Description("是否使用自订按钮一，预设为日期按钮。")>
  Public Property ndButton1() As Boolean

  <DefaultValue(False), Category("PriviZo 属性"), Description("是否使用自订按钮二，预设为F10单选按钮。")>
  Public Property ndButton2() As Boolean

  <DefaultValue(False), Category("PriviZo 属性"), Description("是否使用自订按钮三，预设为F10多选按钮。")>
  Public Property ndButton3() As Boolean

  ''' <summary>
  ''' Nothing until a side button is clicked. After that it holds the clicked button's Name without
  ''' its first two characters, lowercased, as set in m_Button_Click.
  ''' </summary>
  Dim m_ndClickButton As String
  <DefaultValue(""), Category("PriviZo 属性"), Description("传回是哪一个Button触发Click事件(button1,button2,button3)。")>
  Public ReadOnly Property ndClickButton() As String
    Get
      ndClickButton = m_ndClickButton
    End Get
  End Property


  ''' <summary>
  ''' The setter doesn't invalidate, so a new colour appears only at the next paint; ndBRColor2
  ''' behaves the same.
  ''' </summary>
  <Description("边框(外)颜色。"), DefaultValue(GetType(Color), "RoyalBlue"), Category("PriviZo 属性")>
  Public WriteOnly Property ndBRColor1() As Color
    Set(ByVal Value As Color)
      m_ndBRColor1 = Value
    End Set
  End Property

  <Description("边框(内)颜色。"), Category("PriviZo 属性"), DefaultValue(GetType(Color), "Orange")>
  Public WriteOnly Property ndBRColor2() As Color
    Set(ByVal Value As Color)
      m_ndBRColor2 = Value
    End Set
  End Property

  <Category("PriviZo 属性"), Description("自订按钮一的图片。")>
  Public Property ndButtonImg1() As Image
    Get
      Return m_ndButtonImg1
    End Get
    Set(ByVal Value As Image)
      m_ndButtonImg1 = Value
    End Set
  End Property

  <Description("自订按钮二的图片。"), Category("PriviZo 属性")>
  Public Property ndButtonImg2() As Image
    Get
      Return m_ndButtonImg2
    End Get
    Set(ByVal Value As Image)
      m_ndButtonImg2 = Value
    End Set
  End Property

  <Category("PriviZo 属性"), Description("自订按钮三的图片。")>
  Public Property ndButtonImg3() As Image
    Get
      Return m_ndButtonImg3
    End Get
    Set(ByVal Value As Image)
      m_ndButtonImg3 = Value
    End Set
  End Property

  Private m_ndButtonMore As Boolean = False
  ''' <summary>
  ''' Resize shows m_ButtonMore whenever this is True and gives it the last slot in the row; no
  ''' image is assigned to it there.
  ''' </summary>
  <DefaultValue(False), Category("PriviZo 属性"), Description("当内容大於可显示范围时，是否显示<更多内容>按钮，预设为不显示。")>
  Public Property ndButtonMore() As Boolean
    Get
      ndButtonMore = m_ndButtonMore
    End Get
    Set(ByVal Value As Boolean)
      m_ndButtonMore = Value
    End Set
  End Property

  Dim m_ndButtonDateFun As ndButtonDateFunEnum
  <DefaultValue(GetType(ndButtonDateFunEnum), "None"), Category("PriviZo 属性"), Description("设定哪一个Button要处理呼叫日期视窗。")>
  Public WriteOnly Property ndButtonDateFun() As ndButtonDateFunEnum
    Set(ByVal Value As ndButtonDateFunEnum)
      m_ndButtonDateFun = Value
    End Set
  End Property

  Private m_ndReadOnlyHideButton As Boolean = True
  <Browsable(True), Description("当唯读状态时，是否自动隐藏Button。"), Category("PriviZo 属性")>
  Public WriteOnly Property ndReadOnlyHideButton() As Boolean
    Set(ByVal Value As Boolean)
      m_ndReadOnlyHideButton = Value
    End Set
  End Property

#End Region

  <Category("Behavior"), DefaultValue(True)>
  Public Property AutoSize() As Boolean

  Private m_ndBorderStyle As ndBorderStyle = ndBorderStyle.FixedSingle
  <Category("Appearance"), DefaultValue(ndBorderStyle.Fixed3D)>
  Public Property BorderStyle() As ndBorderStyle
    Get
      Return m_ndBorderStyle
    End Get
    Set(ByVal Value As ndBorderStyle)
      m_ndBorderStyle = Value
      ' Invalidate makes OnPaint redraw at once in the new style; the colour setters don't do
      ' this.
      Me.Invalidate()
    End Set
  End Property

#Region "自定事件"

  Event ndButtonClick(ByVal sender As System.Object, ByVal Button1Click As Boolean, ByVal Button2Click As Boolean, ByVal Button3Click As Boolean, ByVal e As System.EventArgs)

  Event ndButtonMoreClick(ByVal sender As Object, ByVal e As System.EventArgs)


#End Region

  ''' <summary>
  ''' Reports the inner box's focus, because focus handed to this control moves on into m_TextBox.
  ''' </summary>
  Public Overrides ReadOnly Property Focused() As Boolean
    Get
      Return m_TextBox.Focused
    End Get
  End Property

  Public ReadOnly Property TextBoxHandle() As IntPtr
    Get
      Return m_TextBox.Handle
    End Get
  End Property

  Public Sub Clear()
    m_TextBox.Clear()
  End Sub

  Public Sub ClearUndo()
    m_TextBox.ClearUndo()
  End Sub

  Public ReadOnly Property Lines() As String()
    Get
      Return m_TextBox.Lines
    End Get
  End Property

  <Category("Behavior"), DefaultValue(False), Description("控制编辑控制项的文字是否可以扩展成ㄧ行以上。")>
  Public Property Multiline() As Boolean
    Get
      Return m_TextBox.Multiline
    End Get
    Set(ByVal Value As Boolean)
      m_TextBox.Multiline = Value
    End Set
  End Property

  ''' <summary>
  ''' Write-only, like several forwarders below: the value lives only in m_TextBox and can't be read
  ''' back through this control.
  ''' </summary>
  <Category("Behavior"), DefaultValue(CChar(ChrW(0)))>
  Public WriteOnly Property PasswordChar() As Char
    Set(ByVal Value As Char)
      m_TextBox.PasswordChar = Value
    End Set
  End Property

  <Category("Behavior"), DefaultValue(False)>
  Public Property [ReadOnly]() As Boolean
    Get
      [ReadOnly] = m_TextBox.ReadOnly
    End Get
    Set(ByVal Value As Boolean)
      m_TextBox.ReadOnly = Value
    End Set
  End Property

  ''' <summary>
  ''' The menu goes to the control and to m_TextBox, which covers most of it.
  ''' </summary>
  Public Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
    Get
      Return MyBase.ContextMenu
    End Get
    Set(ByVal Value As System.Windows.Forms.ContextMenu)
      MyBase.ContextMenu = Value
      m_TextBox.ContextMenu = Value
    End Set
  End Property

  <Category("Appearance"), DefaultValue(ScrollBars.None)>
  Public WriteOnly Property ScrollBars() As ScrollBars
    Set(ByVal Value As ScrollBars)
      m_TextBox.ScrollBars = Value
    End Set
  End Property

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public WriteOnly Property SelectedText() As String
    Set(ByVal Value As String)
      m_TextBox.SelectedText = Value
    End Set
  End Property

  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
  Public WriteOnly Property SelectionLength() As Integer
    Set(ByVal Value As Integer)
      m_TextBox.SelectionLength = Value
    End Set
  End Property

  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>
  Public Property SelectionStart() As Integer
    Get
      Return m_TextBox.SelectionStart
    End Get
    Set(ByVal Value As Integer)
      m_TextBox.SelectionStart = Value
    End Set
  End Property

  <DefaultValue(""), Category("Data"), Description("和控制项关联的使用者定义资料。")>
  Public Property Tag() As Object

  ''' <summary>
  ''' The text lives only in m_TextBox. A changed value raises m_TextBox's TextChanged, and through
  ''' it this class's TextChanged.
  ''' </summary>
  <Category("Appearance"), Description("控制项中包含的文字。"), Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
  Public Overrides Property Text() As String
    Get
      Return m_TextBox.Text
    End Get
    Set(ByVal Value As String)
      m_TextBox.Text = Value
    End Set
  End Property

  <DefaultValue(HorizontalAlignment.Left), Category("Appearance"), Description("表示如何对齐编辑控制项的文字。")>
  Public WriteOnly Property TextAlign() As HorizontalAlignment
    Set(ByVal Value As HorizontalAlignment)
      m_TextBox.TextAlign = Value
    End Set
  End Property

  <Browsable(False)>
  Public ReadOnly Property TextLength() As Integer
    Get
      Return m_TextBox.TextLength
    End Get
  End Property

  Public Sub ScrollToCaret()
    m_TextBox.ScrollToCaret()
  End Sub

  Public Sub SelectAll()
    m_TextBox.SelectAll()
  End Sub

  <Category("Behavior"), Description("表示多行编辑控制项是否自动换行。"), DefaultValue(True)>
  Public WriteOnly Property WordWrap() As Boolean
    Set(ByVal Value As Boolean)
      m_TextBox.WordWrap = Value
    End Set
  End Property

  Public Sub Undo()
    m_TextBox.Undo()
  End Sub

#Region "事件处理"

  ''' <summary>
  ''' The outer GotFocus isn't re-raised itself; subscribers get the GotFocus that m_TextBox raises
  ''' once it takes the focus.
  ''' </summary>
  Private Sub ndTextBase_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
    m_TextBox.Focus()
  End Sub

  ''' <summary>
  ''' The same CancelEventArgs is passed on, so a subscriber that sets Cancel cancels validation of
  ''' this control.
  ''' </summary>
  Private Sub ndTextBase_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
    RaiseEvent Validating(Me, e)
  End Sub

  Private Sub ndTextBase_Validated(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent Validated(Me, e)
  End Sub

  Private Sub ndTextBase_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent VisibleChanged(Me, e)
  End Sub

  Private Sub m_TextBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.GotFocus
    RaiseEvent GotFocus(Me, e)
  End Sub

  Private Sub m_TextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.LostFocus
    RaiseEvent LostFocus(Me, e)
  End Sub

  ''' <summary>
  ''' The same KeyEventArgs goes out, so Handled set by a subscriber, for example through
  ''' AutoTabKey, reaches m_TextBox's own KeyDown.
  ''' </summary>
  Private Sub m_TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyDown
    RaiseEvent KeyDown(Me, e)
  End Sub

  ''' <summary>
  ''' ndTextn's filter sets Handled on this shared KeyPressEventArgs, which keeps rejected
  ''' characters out of m_TextBox.
  ''' </summary>
  Private Sub m_TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles m_TextBox.KeyPress
    RaiseEvent KeyPress(Me, e)
  End Sub

  Private Sub m_TextBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyUp
    RaiseEvent KeyUp(Me, e)
  End Sub

  Private Sub m_TextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_TextBox.MouseDown
    RaiseEvent MouseDown(Me, e)
  End Sub

  Private Sub m_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.TextChanged
    RaiseEvent TextChanged(Me, e)
  End Sub

  Private Sub m_TextBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.DoubleClick
    RaiseEvent DoubleClick(Me, e)
  End Sub

  ''' <summary>
  ''' Side buttons: ndClickButton names the one clicked ("button1".."button3"), and so do the flags.
  ''' </summary>
  Private Sub m_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Button1.Click, m_Button2.Click, m_Button3.Click
    ' Example: a button named m_Button2 gives Substring(2) = "Button2", lowercased to "button2".
    m_ndClickButton = CType(sender, Control).Name.Substring(2).ToLower()
    ' Exactly one of the three flags is True, since only these three buttons are handled here.
    RaiseEvent ndButtonClick(Me, sender Is m_Button1, sender Is m_Button2, sender Is m_Button3, e)
  End Sub

  Private Sub m_ButtonMore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonMore.Click
    RaiseEvent ndButtonMoreClick(Me, e)
  End Sub

  ''' <summary>
  ''' Moves the focus for ndTextc and ndTextn: Enter and Down to the next control, Up to the
  ''' previous one, each only when its bit (Enter = 1, Up = 2, Down = 4) is set in autoTab.
  ''' </summary>
  Friend Sub AutoTabKey(ByVal autoTab As Integer, ByVal e As KeyEventArgs)
    ' Example: with autoTab 5 (Enter + Down), Up gives bit 2 and 5 And 2 = 0, so nothing happens.
    ' Any other key gives bit 0 and always returns.
    Dim bit As Integer = If(e.KeyCode = Keys.Enter, 1, If(e.KeyCode = Keys.Up, 2, If(e.KeyCode = Keys.Down, 4, 0)))
    If (autoTab And bit) = 0 OrElse Me.Parent Is Nothing Then Return
    ' Moves forward unless the key is Up, stops only at tab stops, enters nested containers and
    ' wraps at the ends.
    Me.Parent.SelectNextControl(Me, e.KeyCode <> Keys.Up, True, True, True)
    ' Handled travels back through the shared event args to m_TextBox's KeyDown.
    e.Handled = True
  End Sub

  ''' <summary>
  ''' The border: FixedSingle a frame in ndBRColor1, Fixed3D that frame with a second one inside it
  ''' in ndBRColor2, FixedLine a line under the text in ndBRColor1.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    ' The base paints first and raises Paint, so the border is drawn on top.
    MyBase.OnPaint(e)
    ' One less than the size because a 1-pixel DrawRectangle covers Width + 1 pixels. At 100×24
    ' the frame spans 0..99 by 0..23.
    Dim r As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
    Using p1 As New Pen(m_ndBRColor1), p2 As New Pen(m_ndBRColor2)
      Select Case m_ndBorderStyle
        Case ndBorderStyle.FixedSingle
          e.Graphics.DrawRectangle(p1, r)
        Case ndBorderStyle.Fixed3D
          e.Graphics.DrawRectangle(p1, r)
          ' Shrinks by one pixel on each side, to 1,1 with size 97×21, just inside the outer
          ' frame.
          r.Inflate(-1, -1)
          e.Graphics.DrawRectangle(p2, r)
        Case ndBorderStyle.FixedLine
          ' Draws along the bottom pixel row, y = 23 at height 24.
          e.Graphics.DrawLine(p1, 0, r.Bottom, r.Right, r.Bottom)
      End Select
    End Using
  End Sub

#End Region
End Class
