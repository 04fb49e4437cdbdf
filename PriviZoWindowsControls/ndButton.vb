' A picture-box button whose displayed bitmap is rebuilt each time the Image property is set. The
' current state picture is kept unstretched in m_imgBackImage and composed, together with the more
' mark, icon, text and optional tooltip text, into a new bitmap handed to the PictureBox. The
' mouse overrides choose which of the leave, hover and down pictures to assign to Image. Resizing
' and most visual setters reassign Image to itself, which works because Image's getter returns the
' stored unstretched picture rather than the composed bitmap. Settings whose setters don't
' reassign Image show up at the next recomposition.
Imports System.ComponentModel
Imports System.Drawing.StringFormat
''' <summary>
''' DefaultEvent makes Click the event the designer opens on a double-click.
''' </summary>
<DefaultEvent("Click")> _
Public Class ndButton
    Inherits PictureBox

    ''' <summary>
    ''' Shown when the pointer leaves, and on mouse up outside the button or when no hover picture
    ''' exists.
    ''' </summary>
    Private m_imgMouseLeave As Image
    ''' <summary>
    ''' Optional; when Nothing, entering the button leaves the current picture in place.
    ''' </summary>
    Private m_imgMouseHover As Image
    ''' <summary>
    ''' Optional; only a left press with this set changes the picture.
    ''' </summary>
    Private m_imgMouseDown As Image
    Private m_Text As String
    ''' <summary>
    ''' Color.Empty by default, in which case TextColor falls back to ForeColor.
    ''' </summary>
    Private m_TextColor As Color
    Private m_TextAlign As ContentAlignment
    Private m_imgIcon As Image
    Private m_IconImageAlign As ContentAlignment
    Private m_IconHoldPlace As Boolean
    ''' <summary>
    ''' When True, a small triangle is drawn at the right and 10 pixels are taken from the room left
    ''' for icon and text.
    ''' </summary>
    Private m_ShowMoreIcon As Boolean
    Private m_ToolTip As String
    Private m_ToolTipColor As Color
    Private m_ToolTipFont As Font
    ''' <summary>
    ''' When True, m_ToolTip is also drawn on the button at the bottom center of the text room.
    ''' </summary>
    Private m_ToolTipShowOnButton As Boolean

    ''' <summary>
    ''' The unstretched picture of the current state. Image's getter returns this, so reassigning
    ''' Image to itself recomposes from the source and not from the last composed bitmap.
    ''' </summary>
    Private m_imgBackImage As Image

    ''' <summary>
    ''' When True, setting Image first resizes the control to the picture's size.
    ''' </summary>
    Private m_AutoSize As Boolean

    ''' <summary>
    ''' Replaced by a new ToolTip on every ndToolTip set.
    ''' </summary>
    Private m_ToolTipControl As ToolTip
    ''' <summary>
    ''' Drawing reads m_Text, which is set through ndText, rather than this property.
    ''' </summary>
    Public Overloads Property Text() As String


    ''' <summary>
    ''' Passed as is to DrawSplit with the picture and target rectangle. Being an auto property,
    ''' changing it redraws nothing until Image is next set.
    ''' </summary>
    <Category("PriviZo 属性"), _
     Description("背景图片的切割位置（Width1,Height1,Width2,Height2）")> _
    Public Property ndSplit As String

    <Category("PriviZo 属性"), _
     Description("鼠标离开后显示的图片")> _
    Public Property ndImageMouseLeave() As Image
        Get
            Return m_imgMouseLeave
        End Get
        Set(ByVal value As Image)
            ' Assigning the leave picture also shows it at once, whatever the pointer is doing.
            m_imgMouseLeave = value
            Me.Image = value '重绘按钮
        End Set
    End Property
    <Category("PriviZo 属性"), _
     Description("鼠标移到按钮上时显示的图片")> _
    Public Property ndImageMouseHover() As Image
        Get
            Return m_imgMouseHover
        End Get
        Set(ByVal value As Image)
            m_imgMouseHover = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
     Description("鼠标按下时显示的图片")> _
    Public Property ndImageMouseDown() As Image
        Get
            Return m_imgMouseDown
        End Get
        Set(ByVal value As Image)
            m_imgMouseDown = value
        End Set
    End Property

    ''' <summary>
    ''' The picture of the current state, unstretched. Setting it redraws the button: the picture
    ''' stretched by ndSplit, the icon, the text, the more mark and the tooltip text are composed
    ''' into the PictureBox's image.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Image() As Image
        Get
            Return m_imgBackImage
        End Get
        Set(ByVal value As Image)
            ' Stored before resizing, because with m_AutoSize the Size change below raises
            ' OnResize, which reads Image back and recomposes from this field.
            m_imgBackImage = value
            If value Is Nothing Then
                ' Nothing clears the shown bitmap and skips composing.
                MyBase.Image = Nothing
                Return
            End If
            ' A size change here recomposes once inside OnResize; the composition below then runs
            ' again at the final size.
            If m_AutoSize Then Me.Size = value.Size
            ' Bitmap rejects a zero width or height, so a collapsed control still gets a 1 by 1
            ' bitmap.
            Dim bmp As New Bitmap(Math.Max(1, Me.Width), Math.Max(1, Me.Height))
            Dim r As New Rectangle(0, 0, bmp.Width, bmp.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                ' The picture covers the whole bitmap first, so everything drawn after lies on top
                ' of it.
                DrawSplit(g, value, ndSplit, r)
                ' room is the space for icon and text; each step below narrows it.
                Dim room As Rectangle = r
                If m_ShowMoreIcon Then
                    ' The more mark: a small triangle pointing down at the right.
                    Dim x As Integer = r.Right - 9, y As Integer = r.Height \ 2 - 1
                    ' For a 100 by 30 button, x is 91 and y is 14, which gives the triangle
                    ' (91,14), (96,14), (93,17) in the text color.
                    Using b As New SolidBrush(TextColor())
                        g.FillPolygon(b, New Point() {New Point(x, y), New Point(x + 5, y), New Point(x + 2, y + 3)})
                    End Using
                    ' Taking 10 pixels off keeps the icon and text left of the mark, whose left
                    ' edge is at Right minus 9.
                    room.Width -= 10
                End If
                If m_imgIcon IsNot Nothing Then
                    DrawIcon(g, m_imgIcon, room, m_IconImageAlign)
                    ' TextRoom gets the icon's width and alignment, so the text room excludes the
                    ' icon.
                    room = TextRoom(room, m_imgIcon.Width, m_IconImageAlign)
                ElseIf m_IconHoldPlace Then
                    ' With no icon but ndIconHoldPlace set, TextRoom is given a width of 16 where
                    ' an icon would give its own width.
                    room = TextRoom(room, 16, m_IconImageAlign)
                End If
                ' The text color is ndTextColor, or ForeColor when that is empty; the alignment is
                ' ndTextAlign.
                DrawText(g, m_Text, Me.Font, TextColor(), room, m_TextAlign)
                If m_ToolTipShowOnButton Then
                    ' The tooltip text shares the room with the main text, at bottom center. It
                    ' uses ndToolTipFont, or the control font when that is Nothing.
                    DrawText(g, m_ToolTip, If(m_ToolTipFont, Me.Font), m_ToolTipColor, room, ContentAlignment.BottomCenter)
                End If
            End Using
            ' Only the composed bitmap goes to the PictureBox; m_imgBackImage keeps the source.
            MyBase.Image = bmp
        End Set
    End Property

    Private Function TextColor() As Color
        ' Color.Empty, the value of an unset Color field, selects ForeColor.
        Return If(m_TextColor.IsEmpty, Me.ForeColor, m_TextColor)
    End Function

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)
        ' Without a hover picture, entering keeps what is shown.
        If m_imgMouseHover IsNot Nothing Then Me.Image = m_imgMouseHover
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Resets to the leave picture; if that is Nothing, the button shows no bitmap.
        Me.Image = m_imgMouseLeave
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Right and middle presses, or a left press with no down picture, leave the picture
        ' unchanged.
        If e.Button = MouseButtons.Left AndAlso m_imgMouseDown IsNot Nothing Then Me.Image = m_imgMouseDown
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' e.Location is in client coordinates, so Contains tells whether the release was over the
        ' button. A release inside with a hover picture set shows that picture; otherwise the
        ' leave picture is shown.
        Me.Image = If(Me.ClientRectangle.Contains(e.Location) AndAlso m_imgMouseHover IsNot Nothing, m_imgMouseHover, m_imgMouseLeave)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Not (Me.Image Is Nothing) Then
            ' Recomposes at the new size from the stored picture.
            Me.Image = Me.Image '重绘按钮
        End If
    End Sub
    <Browsable(True), Category("PriviZo 属性"), _
     Description("是否根据图片大小自动调整按钮大小")> _
    Public Shadows Property ndAutoSize() As Boolean
        Get
            Return Me.m_AutoSize
        End Get
        Set(ByVal value As Boolean)

            ' Keeps m_AutoSize, which the Image setter reads, and the base AutoSize in step.
            Me.m_AutoSize = value
            Me.AutoSize = value

        End Set
    End Property
    <Description("是否根据图片大小自动调整按钮大小")> _
    <Browsable(True)> _
    <Category("PriviZo 属性")> _
    Public Shadows Property AutoSize As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            ' This leaves m_AutoSize unchanged, so the Image setter's resize follows ndAutoSize
            ' only.
            MyBase.AutoSize = value
        End Set
    End Property
    <Description("按钮文字"), _
            Category("PriviZo 属性")> _
    Public Property ndText As String
        Get
            Return Me.m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
            ' Recomposes only when a picture is set; otherwise the new text appears once a picture
            ' is assigned.
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
        End Set
    End Property

    <Browsable(True), Category("PriviZo 属性"), _
        Description("按钮文字字体")> _
    Public Property ndTextFont As Font
        Get
            ' Reads and writes the control's Font. The Image setter uses it for the button text,
            ' and for the tooltip text when ndToolTipFont is Nothing.
            Return Me.Font
        End Get
        Set(value As Font)
            Me.Font = value
        End Set
    End Property

    <Category("PriviZo 属性"), _
       Description("按钮文字颜色")> _
    Public Property ndTextColor As Color
        Get
            Return Me.m_TextColor
        End Get
        Set(ByVal value As Color)
            m_TextColor = value
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
        End Set
    End Property

    <Description("按钮文字对齐方式"), _
            Category("PriviZo 属性")> _
    Public Property ndTextAlign() As ContentAlignment
        Get
            Return m_TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            ' Stored only; the new alignment appears when Image is next set, for example on hover,
            ' leave or resize.
            m_TextAlign = value
        End Set
    End Property

    <Description("按钮上小图标的图片"), _
            Category("PriviZo 属性")> _
    Public Property ndIconImage() As Image
        Get
            Return m_imgIcon
        End Get
        Set(ByVal value As Image)
            ' Stored only; the icon and its width in the text room apply at the next
            ' recomposition.
            m_imgIcon = value
        End Set
    End Property

    <Description("按钮上小图标的对齐方式"), _
            Category("PriviZo 属性")> _
    Public Property ndIconImageAlign() As ContentAlignment
        Get
            Return m_IconImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_IconImageAlign = value
        End Set
    End Property

    Public Property ndIconHoldPlace() As Boolean
        Get
            Return m_IconHoldPlace
        End Get
        Set(ByVal value As Boolean)
            m_IconHoldPlace = value
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
        End Set
    End Property

    Public Property ndIconMore() As Boolean
        Get
            Return m_ShowMoreIcon
        End Get
        Set(ByVal value As Boolean)
            m_ShowMoreIcon = value
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
        End Set
    End Property

    Public Property ndToolTip() As String
        Get
            Return m_ToolTip
        End Get
        Set(ByVal value As String)
            m_ToolTip = value
            ' Recomposes so that the new text shows on the button when ndShowToolTipOnButton is
            ' set.
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
            ' Clears the text on the previous ToolTip so it stops appearing over this control
            ' once the new one takes over, and releases it with its window.
            If Not m_ToolTipControl Is Nothing Then 
                m_ToolTipControl.SetToolTip(Me, "")
                m_ToolTipControl.Dispose()
            End If
            m_ToolTipControl = New ToolTip
            m_ToolTipControl.SetToolTip(Me, value)
            ' InitialDelay is in milliseconds, so the popup waits 800 ms after the pointer rests.
            m_ToolTipControl.InitialDelay = 800
        End Set
    End Property

    <Description("显示在按钮上的提示文字颜色，仅在允许在按钮上显示提示文本的时候有效"), _
            Category("PriviZo 属性")> _
    Public Property ndToolTipColor() As Color
        Get
            Return Me.m_ToolTipColor
        End Get
        Set(ByVal value As Color)
            m_ToolTipColor = value
            If Not (Me.Image Is Nothing) Then
                Me.Image = Me.Image '重绘按钮  
            End If
        End Set
    End Property

    <Browsable(True), Category("PriviZo 属性"), _
        Description("显示在按钮上的提示文字字体，仅在允许在按钮上显示提示文本的时候有效")> _
    Public Property ndToolTipFont() As Font
        Get
            Return m_ToolTipFont
        End Get
        Set(ByVal value As Font)
            m_ToolTipFont = value
        End Set
    End Property

    Public Property ndShowToolTipOnButton() As Boolean
        Get
            Return m_ToolTipShowOnButton
        End Get
        Set(ByVal value As Boolean)
            ' Stored only; the tooltip text appears on or disappears from the button at the next
            ' recomposition.
            m_ToolTipShowOnButton = value
        
        End Set
    End Property

    Shared Sub New()
        ' A shared constructor runs once, before the first instance or shared member is used, so
        ' Startup runs once for this type.
        Startup()
    End Sub
    ''' <summary>
    ''' A Win32 extended window style flag, added through CreateParams below.
    ''' </summary>
    Private Const WS_EX_TRANSPARENT = &H20

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' CreateParams is read when the window handle is created, so the style takes effect
            ' then. It is OR-ed in so the base styles are kept.
            cp.ExStyle = cp.ExStyle Or WS_EX_TRANSPARENT
            Return cp
        End Get
    End Property
End Class
