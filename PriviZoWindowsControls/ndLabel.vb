Imports System.ComponentModel
''' <summary>
''' Label with a small icon and an optional shadow under its text.
''' </summary>
Public Class ndLabel
    Inherits Label

    Private m_imgIcon As Image
    Private m_IconImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
    Private m_HideImage As Boolean
    Private m_Shadow As Boolean

    <Browsable(True), Category("PriviZo 属性"), Description("是否根据文字自动调整大小")> _
    Public Property ndAutoSize() As Boolean
        Get
            Return Me.AutoSize
        End Get
        Set(ByVal value As Boolean)
            Me.AutoSize = value
        End Set
    End Property

    <Category("PriviZo 属性"), Description("是否隐藏小图标")> _
    Public Property ndHideImage() As Boolean
        Get
            Return m_HideImage
        End Get
        Set(ByVal value As Boolean)
            m_HideImage = value
            If Me.AutoSize Then Me.Size = Me.PreferredSize
            Me.Invalidate()
        End Set
    End Property

    <Category("PriviZo 属性"), Description("小图标的图片")> _
    Public Property ndIconImage() As Image
        Get
            Return m_imgIcon
        End Get
        Set(ByVal value As Image)
            m_imgIcon = value
            If Me.AutoSize Then Me.Size = Me.PreferredSize
            Me.Invalidate()
        End Set
    End Property

    <Category("PriviZo 属性"), Description("小图标的对齐方式")> _
    Public Property ndIconImageAlign() As ContentAlignment
        Get
            Return m_IconImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_IconImageAlign = value
            Me.Invalidate()
        End Set
    End Property

    <Category("PriviZo 属性"), Description("文字是否带阴影")> _
    Public Property ndShadow() As Boolean
        Get
            Return m_Shadow
        End Get
        Set(ByVal value As Boolean)
            m_Shadow = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The text's size, widened by the icon's width (and as high as the icon) when the icon shows.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
        Dim s As Size = MyBase.GetPreferredSize(proposedSize)
        If m_imgIcon Is Nothing OrElse m_HideImage Then Return s
        Return New Size(s.Width + m_imgIcon.Width, Math.Max(s.Height, m_imgIcon.Height))
    End Function

    ''' <summary>
    ''' The icon unless ndHideImage, then the text at TextAlign beside it, over a grey copy one
    ''' pixel down and right when ndShadow.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim r As Rectangle = Me.ClientRectangle
        If m_imgIcon IsNot Nothing AndAlso Not m_HideImage Then
            DrawIcon(e.Graphics, m_imgIcon, r, m_IconImageAlign)
            r = TextRoom(r, m_imgIcon.Width, m_IconImageAlign)
        End If
        If m_Shadow Then
            r.Offset(1, 1)
            DrawText(e.Graphics, Me.Text, Me.Font, Color.Gray, r, Me.TextAlign)
            r.Offset(-1, -1)
        End If
        DrawText(e.Graphics, Me.Text, Me.Font, Me.ForeColor, r, Me.TextAlign)
    End Sub
End Class
