' A check box drawn from six pictures, one for each combination of checked state and pointer state
' (plain, hover, down). The mouse overrides keep m_MouseHover and m_MouseDown current and
' invalidate. OnPaint then asks ndDraw.StateImage for the picture matching Checked and those
' flags, draws it through DrawSplit, and puts the icon and text on top. When no picture comes
' back, the ordinary CheckBox painting is used. GetPreferredSize makes the same picture choice, so
' with ndAutoSize the control takes the current state's picture size.
Imports System.ComponentModel
<DefaultEvent("Click")> _
Public Class ndCheckButton
    Inherits CheckBox

    ''' <summary>
    ''' These picture fields are read at each paint, so a new picture shows at the next repaint.
    ''' </summary>
    Private m_ImageChecked As Image
    Private m_ImageUnChecked As Image
    Private m_ImageChecked_MouseHover As Image
    Private m_ImageChecked_MouseDown As Image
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

    ''' <summary>
    ''' Set from StateImage at each paint and holds the picture last chosen.
    ''' </summary>
    Private m_imgBackImage As Image

    ''' <summary>
    ''' Read by GetPreferredSize; kept equal to AutoSize by both setters.
    ''' </summary>
    Private m_AutoSize As Boolean

    ''' <summary>
    ''' Passed to DrawSplit with the state picture and the client rectangle at each paint.
    ''' </summary>
    <Category("PriviZo 属性"), _
    Description("背景图片的切割位置（Width1,Height1,Width2,Height2）")> _
    Public Property ndSplit As String

    <Category("PriviZo 属性"), _
   Description("Checked 时的图片")> _
    Public Property ndImageChecked() As Image
        Get
            Return Me.m_ImageChecked
        End Get
        Set(ByVal value As Image)
            Me.m_ImageChecked = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
    Description("鼠标移到按钮上时显示的图片")> _
    Public Property ndImageCheckedMouseHover() As Image
        Get
            Return Me.m_ImageChecked_MouseHover
        End Get
        Set(ByVal value As Image)
            Me.m_ImageChecked_MouseHover = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
    Description("鼠标按下时显示的图片")> _
    Public Property ndImageCheckedMouseDown() As Image
        Get
            Return Me.m_ImageChecked_MouseDown
        End Get
        Set(ByVal value As Image)
            Me.m_ImageChecked_MouseDown = value
        End Set
    End Property
    <Category("PriviZo 属性"), _
    Description("UnChecked 时的图片")> _
    Public Property ndImageUnChecked() As Image
        Get
            Return Me.m_ImageUnChecked
        End Get
        Set(ByVal value As Image)
            Me.m_ImageUnChecked = value
        End Set
    End Property
    <Category("PriviZo 属性"), _
    Description("鼠标移到按钮上时显示的图片")> _
    Public Property ndImageUnCheckedMouseHover() As Image
        Get
            Return Me.m_ImageUnChecked_MouseHover
        End Get
        Set(ByVal value As Image)
            Me.m_ImageUnChecked_MouseHover = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
    Description("鼠标按下时显示的图片")> _
    Public Property ndImageUnCheckedMouseDown() As Image
        Get
            Return Me.m_ImageUnChecked_MouseDown
        End Get
        Set(ByVal value As Image)
            Me.m_ImageUnChecked_MouseDown = value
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

            Me.m_AutoSize = value
            ' Writing AutoSize sets m_AutoSize again, so both stay equal whichever property is
            ' set.
            Me.AutoSize = value

        End Set
    End Property

    <Browsable(True), Category("PriviZo 属性"), _
        Description("是否根据图片大小自动调整按钮大小")> _
    Public Shadows Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
            ' Keeps ndAutoSize in step when AutoSize is set directly.
            Me.m_AutoSize = value
        End Set
    End Property

    Private Function StateImage() As Image
        ' The six pictures go in this fixed order: checked, checked hover, checked down,
        ' unchecked, unchecked hover, unchecked down. ndRadioButton passes its own pictures in the
        ' same order.
        Return ndDraw.StateImage(Me.Checked, m_MouseDown, m_MouseHover, New Image() {m_ImageChecked, m_ImageChecked_MouseHover, m_ImageChecked_MouseDown, m_ImageUnChecked, m_ImageUnChecked_MouseHover, m_ImageUnChecked_MouseDown})
    End Function

    ''' <summary>
    ''' The image of the state stretched by ndSplit, the icon at ndIconImageAlign and the text;
    ''' without images the usual check box.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The choice is made at every paint, so changes to Checked, the flags or the picture
        ' properties show once the control is invalidated.
        m_imgBackImage = StateImage()
        If m_imgBackImage Is Nothing Then
            ' With no picture for this state, the standard CheckBox look is drawn, including its
            ' own text.
            MyBase.OnPaint(e)
            Return
        End If
        DrawSplit(e.Graphics, m_imgBackImage, Me.ndSplit, Me.ClientRectangle)
        ' The icon and text are laid over the whole client rectangle, after the picture, so they
        ' stay on top.
        DrawIcon(e.Graphics, m_imgIcon, Me.ClientRectangle, m_IconImageAlign)
        DrawText(e.Graphics, Me.Text, Me.Font, Me.ForeColor, Me.ClientRectangle, Me.TextAlign)
    End Sub

    ''' <summary>
    ''' With ndAutoSize the button takes the size of its image.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
        Dim img As Image = StateImage()
        ' Returns the current state's picture size, so the preferred size can change between
        ' states when the pictures differ.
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
        ' Any button sets the press flag; Invalidate then repaints with the down picture for the
        ' current Checked state.
        m_MouseDown = True
        MyBase.OnMouseDown(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' Cleared on release. A click makes the base CheckBox toggle Checked, and the repaint then
        ' picks from the other state's pictures.
        m_MouseDown = False
        MyBase.OnMouseUp(e)
        Me.Invalidate()
    End Sub

    Shared Sub New()
        Startup()
    End Sub
End Class
