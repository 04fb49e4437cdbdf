' A radio button drawn from six state pictures in the same way as ndCheckButton. The mouse
' overrides set m_MouseHover and m_MouseDown and invalidate. OnPaint draws the picture that
' ndDraw.StateImage picks for Checked and those flags, then the icon and the text. The text starts
' PadLeft pixels from the left and uses ForeColor_Checked while checked, if that color is set.
' Without a picture, the ordinary RadioButton painting is used. With ndAutoSize set,
' GetPreferredSize follows the same picture choice.
Imports System.ComponentModel

<DefaultEvent("Click")> _
Public Class ndRadioButton
    Inherits RadioButton

    Public ndTag As Object
    Private m_ImageChecked As Image
    Private m_ImageChecked_MouseHover As Image
    Private m_ImageChecked_MouseDown As Image
    Private m_ImageUnChecked As Image
    Private m_ImageUnChecked_MouseHover As Image
    Private m_ImageUnChecked_MouseDown As Image
    Private m_imgIcon As Image
    Private m_IconImageAlign As ContentAlignment
    ''' <summary>
    ''' True between a press and a release of any mouse button.
    ''' </summary>
    Private m_MouseDown As Boolean
    ''' <summary>
    ''' True while the pointer is over the control.
    ''' </summary>
    Private m_MouseHover As Boolean
    Private m_ToolTip As String
    Private m_ToolTipControl As ToolTip
    ''' <summary>
    ''' Color.Empty by default, which keeps ForeColor for checked text.
    ''' </summary>
    Private m_ForeColorChecked As Color
    ''' <summary>
    ''' The left inset of the text rectangle in pixels; the icon ignores it.
    ''' </summary>
    Private m_PadLeft As Integer

    Private m_imgBackImage As Image

    ''' <summary>
    ''' Read by GetPreferredSize and set through ndAutoSize.
    ''' </summary>
    Private m_AutoSize As Boolean

    ''' <summary>
    ''' Passed to DrawSplit with the state picture and the client rectangle at each paint.
    ''' </summary>
    <Category("PriviZo 属性"), _
     Description("背景图片的切割位置（Width1,Height1,Width2,Height2）")> _
     Public Property ndSplit As String

    ''' <summary>
    ''' StateImage reads these six properties at every paint, so a new picture shows at the next
    ''' repaint.
    ''' </summary>
    <Category("PriviZo 属性"), _
     Description("Checked 时的图片")> _
     Public Property ndImageChecked() As Image
    <Category("PriviZo 属性"), _
     Description("鼠标移到按钮上时显示的图片")> _
     Public Property ndImageCheckedMouseHover() As Image
    <Category("PriviZo 属性"), _
     Description("鼠标按下时显示的图片")> _
     Public Property ndImageCheckedMouseDown() As Image
    <Category("PriviZo 属性"), _
     Description("UnChecked 时的图片")> _
     Public Property ndImageUnChecked() As Image
    <Category("PriviZo 属性"), _
     Description("鼠标移到按钮上时显示的图片")> _
     Public Property ndImageUnCheckedMouseHover() As Image
    <Category("PriviZo 属性"), _
     Description("鼠标按下时显示的图片")> _
     Public Property ndImageUnCheckedMouseDown() As Image
    Public Property ndToolTip() As String
        Get
            Return m_ToolTip
        End Get
        Set(ByVal value As String)
            ' The text is only given to the ToolTip; it is never drawn on the control.
            m_ToolTip = value
            ' Clears this control's text on the old ToolTip and disposes it before the new one
            ' takes over.
            If Not m_ToolTipControl Is Nothing Then
                m_ToolTipControl.SetToolTip(Me, "")
                m_ToolTipControl.Dispose()
            End If
            m_ToolTipControl = New ToolTip
            m_ToolTipControl.SetToolTip(Me, value)
            ' The delay is in milliseconds: 800 ms before the popup shows.
            m_ToolTipControl.InitialDelay = 800
        End Set
    End Property
    <Category("PriviZo 属性"), _
    Description("按钮上小图标的图片")> _
    Public Property ndIconImage() As Image
        Get
            Return m_imgIcon
        End Get
        Set(ByVal value As Image)
            m_imgIcon = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
    Description("按钮上小图标的对齐方式")> _
    Public Property ndIconImageAlign() As ContentAlignment
        Get
            Return m_IconImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_IconImageAlign = value
        End Set
    End Property

    <Browsable(True), Category("PriviZo 属性"), _
    Description("是否根据图片大小自动调整按钮大小")> _
    Public Shadows Property ndAutoSize() As Boolean
        Get
            Return Me.m_AutoSize
        End Get
        Set(ByVal value As Boolean)

            ' Sets both the flag that GetPreferredSize reads and the base AutoSize.
            Me.m_AutoSize = value
            Me.AutoSize = value

        End Set
    End Property
    Public Property ForeColor_Checked() As Color
        Get
            Return m_ForeColorChecked
        End Get
        Set(ByVal value As Color)
            m_ForeColorChecked = value
        End Set
    End Property

    Public Property PadLeft() As Integer
        Get
            Return m_PadLeft
        End Get
        Set(ByVal value As Integer)
            m_PadLeft = value
        End Set
    End Property
    Private Function StateImage() As Image
        ' The pictures are in the same order as in ndCheckButton; the hover and down flags come
        ' from the mouse overrides.
        Return ndDraw.StateImage(Me.Checked, m_MouseDown, m_MouseHover, New Image() {ndImageChecked, ndImageCheckedMouseHover, ndImageCheckedMouseDown, ndImageUnChecked, ndImageUnCheckedMouseHover, ndImageUnCheckedMouseDown})
    End Function

    ''' <summary>
    ''' The image of the state stretched by ndSplit, the icon at ndIconImageAlign and the text,
    ''' PadLeft in from the left, in ForeColor_Checked when checked; without images the usual
    ''' radio button.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Chosen again at every paint, so changes to Checked or the flags show after Invalidate.
        m_imgBackImage = StateImage()
        If m_imgBackImage Is Nothing Then
            ' With no picture for this state, the standard RadioButton look is drawn.
            MyBase.OnPaint(e)
            Return
        End If
        DrawSplit(e.Graphics, m_imgBackImage, Me.ndSplit, Me.ClientRectangle)
        DrawIcon(e.Graphics, m_imgIcon, Me.ClientRectangle, m_IconImageAlign)
        ' When unchecked, or when checked with an empty ForeColor_Checked, the color falls back to
        ' ForeColor.
        Dim color As Color = If(Me.Checked AndAlso Not m_ForeColorChecked.IsEmpty, m_ForeColorChecked, Me.ForeColor)
        ' Example: PadLeft 20 on a 120 by 30 button gives a text rectangle from x 20 to 120, 100
        ' wide and 30 high. The icon above still uses the full client rectangle.
        DrawText(e.Graphics, Me.Text, Me.Font, color, Rectangle.FromLTRB(m_PadLeft, 0, Me.Width, Me.Height), Me.TextAlign)
    End Sub

    ''' <summary>
    ''' With ndAutoSize the button takes the size of its image.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
        Dim img As Image = StateImage()
        ' Returns the current state's picture size, which can change as Checked or the mouse flags
        ' change.
        If m_AutoSize AndAlso img IsNot Nothing Then Return img.Size
        Return MyBase.GetPreferredSize(proposedSize)
    End Function

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        ' The flag is set before the base call and the repaint, so the next OnPaint sees it.
        m_MouseHover = True
        MyBase.OnMouseEnter(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_MouseHover = False
        MyBase.OnMouseLeave(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Any mouse button sets the press flag.
        m_MouseDown = True
        MyBase.OnMouseDown(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' Cleared on release; the repaint then picks the hover or plain picture for the new
        ' Checked state.
        m_MouseDown = False
        MyBase.OnMouseUp(e)
        Me.Invalidate()
    End Sub

    Shared Sub New()
        ' Runs Startup once for this type, before first use.
        Startup()
    End Sub
End Class
