Imports System.ComponentModel
<DefaultEvent("ValueChanged")> _
Partial Public Class ndProgressBar
    Inherits Control

    Private components As ComponentModel.Container = Nothing
    ''' <summary>
    ''' Stored as Long, with a default range of 0 to 100. Value, Maximum and Minimum have no
    ''' setters, so only code inside this class can change these three.
    ''' </summary>
    Private mValue As Long = 0
    Private mMaxValue As Long = 100
    Private mMinValue As Long = 0
    Private mStateText As String = String.Empty
    Private mStateTextTextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    Private mAutoProgressText As Boolean = True
    Private mAutoProgressCenter As Boolean = True
    ''' <summary>
    ''' Same green as the "0, 211, 40" DefaultValue on ProgressColor and the Green entry in its
    ''' description.
    ''' </summary>
    Private mProgressColor As Color = System.Drawing.Color.FromArgb(0, 211, 40)
    Private mHighlightColor As Color = Color.White
    Private mBackgroundColor As Color = Color.FromArgb(201, 201, 201)

    ''' <summary>
    ''' Creates a new instance of the progress bar control.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' AllPaintingInWmPaint, DoubleBuffer and UserPaint work together. The control paints
        ' itself, skips the separate background erase and draws through an off-screen buffer,
        ' which avoids flicker.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        ' Repaints the whole control on every resize, so the bar is redrawn at the new size.
        SetStyle(ControlStyles.ResizeRedraw, True)
        ' Lets the control receive focus.
        SetStyle(ControlStyles.Selectable, True)
        ' Must be set before BackColor is assigned Transparent below. Without it, that
        ' assignment throws ArgumentException.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.UserPaint, True)
        BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' <para >Note: This property is READONLY.
    ''' Gets the current value of the progress bar control.
    ''' </para>
    ''' </summary>
    ''' <returns>Returns the current value of the progress bar control.</returns>
    ''' <remarks>This property is READONLY.</remarks>
    <DefaultValue(0), Category("ProgressBar"), _
    Description("当前进度值.")> _
    Public ReadOnly Property Value() As Long
        Get
            Return mValue
        End Get
    End Property
    ''' <summary>
    ''' <para >Note: This property is READONLY
    ''' Gets the maximum possible value allowed in the progress bar.</para>.
    ''' </summary>
    ''' <returns>Returns the maximum possible value allowed in the progress bar.</returns>
    ''' <remarks>This property is READONLY.</remarks>
    <DefaultValue(100), Category("ProgressBar"), _
    Description("最大值.")> _
    Public ReadOnly Property Maximum() As Long
        Get
            Return mMaxValue
        End Get
    End Property
    ''' <summary>
    ''' <para >Note: This property is READONLY
    ''' Gets the mimimum possible value allowed in the progress bar.</para>.
    ''' </summary>
    ''' <returns>Returns the mimimum possible value allowed in the progress bar.</returns>
    ''' <remarks>This property is READONLY.</remarks>
    <DefaultValue(0), Category("ProgressBar"), _
    Description("最小值.")> _
    Public ReadOnly Property Minimum() As Long
        Get
            Return mMinValue
        End Get
    End Property

    ''' <summary>
    ''' <para>Gets ot sets the informations that are displayed on the top of the progress bar control.</para>
    ''' </summary>
    ''' <value>The informations that are displayed on the top of the progress bar control.</value>
    ''' <returns>Returns the informations that are displayed on the top of the progress bar control.</returns>
    <DefaultValue(0), Category("ProgressBar"), _
    Description("状态信息.")> _
    Public Property StateText() As String
        Get
            Return mStateText
        End Get
        Set(ByVal value As String)
            mStateText = value
            Invalidate()
        End Set
    End Property

    ' mStateTextTextAlign (ContentAlignment)
    ''' <summary>
    ''' <para>Gets or sets the state text align.</para>
    ''' </summary>
    ''' <value>The state text align.</value>
    ''' <returns>Returns the state text align.</returns>
    <Description("状态信息文本对齐方式"), Category("ProgressBar"), _
     DefaultValue(GetType(ContentAlignment), "ContentAlignment.MiddleCenter")> _
    Public Property StateTextTextAlign() As ContentAlignment
        Get
            Return mStateTextTextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            mStateTextTextAlign = value
            Invalidate()
        End Set
    End Property
    ' mAutoProgressText (Boolean)
    ''' <summary>
    ''' <para>Gets or sets a value that indicates whether
    ''' to show the progress percentage text on the progress bar.</para>
    ''' </summary>
    ''' <value>True = Show the progress percentage.
    ''' False = Hide the progress percentage.</value>
    ''' <returns>True if the progress bar is showing the progress percentage,
    ''' false if it's not.</returns>
    <DefaultValue(True)> _
    <Description("是否自动显示当前进度百分比")> _
    <Category("ProgressBar")> _
    <Browsable(True)> _
    Public Property AutoProgressText() As Boolean
        Get
            Return mAutoProgressText
        End Get
        Set(ByVal value As Boolean)
            mAutoProgressText = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' <para>Gets or sets a value that indicates whether
    ''' the text is centered on the filled part instead of the whole progress bar.</para>
    ''' </summary>
    ''' <value>True = Center the text on the filled part.
    ''' False = Center the text on the whole bar.</value>
    ''' <returns>True if the text is centered on the filled part,
    ''' false if it's not.</returns>
    <DefaultValue(True)> _
    <Browsable(True)> _
    <Category("ProgressBar")> _
    <Description("显示的文字是否显示在进度中间，而不是整个进度条中间")> _
    Public Property AutoProgressCenter() As Boolean
        Get
            Return mAutoProgressCenter
        End Get
        Set(ByVal value As Boolean)
            mAutoProgressCenter = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' <para>Sets the color for the progress bar.</para>
    ''' </summary>
    ''' <returns>the color for the progress bar.</returns>
    <Description("The color for the progress bar." + _
                 "210, 000, 000 = Red" + ControlChars.Lf + _
                 "210, 202, 000 = Yellow" + ControlChars.Lf + _
                 "000, 163, 211 = Blue" + ControlChars.Lf + _
                 "000, 211, 040 = Green" + ControlChars.Lf)> _
    <DefaultValue(GetType(Color), "0, 211, 40")> _
    <Category("ProgressBar")> _
    Public Property ProgressColor() As Color
        Get
            Return mProgressColor
        End Get
        Set(ByVal value As Color)
            mProgressColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' <para>Sets the color for the progress bar highlights.</para>
    ''' </summary>
    ''' <returns>the color for the progress bar highlights.</returns>
    <DefaultValue(GetType(Color), "White")> _
    <Category("ProgressBar")> _
    <Description("The color of the highlights.")> _
    Public Property HighlightColor() As Color
        Get
            Return mHighlightColor
        End Get
        Set(ByVal value As Color)
            mHighlightColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' <para >Sets the background color of the progress bar.</para>
    ''' </summary>
    ''' <returns > the color for the background of the progress bar.</returns>
    <Description("The color of the background.")> _
    <Category("ProgressBar")> _
    <DefaultValue(GetType(Color), "201,201,201")> _
    Public Property BackgroundColor() As Color
        Get
            Return mBackgroundColor
        End Get
        Set(ByVal value As Color)
            mBackgroundColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' <para >Occurs when the value of the progress bar changes.</para>
    ''' </summary>
    Public Event ValueChanged As ValueChangedHandler
    ''' <summary>
    ''' Handlers receive only the new value; the old value is not passed.
    ''' </summary>
    Public Delegate Sub ValueChangedHandler(NewValue As Long)
    Public Event MinChanged As MinChangedHandler
    Public Delegate Sub MinChangedHandler(NewMin As Long)
    Public Event MaxChanged As MaxChangedHandler
    Public Delegate Sub MaxChangedHandler(NewMax As Long)

    ''' <summary>
    ''' Changes Value, raising ValueChanged and repainting when it differs.
    ''' </summary>
    Public Sub SetValue(ByVal NewValue As Long)
        If NewValue = mValue Then Return
        mValue = NewValue
        RaiseEvent ValueChanged(NewValue)
        Invalidate()
    End Sub

    Public Sub SetMinimum(ByVal NewMin As Long)
        If NewMin = mMinValue Then Return
        mMinValue = NewMin
        RaiseEvent MinChanged(NewMin)
        Invalidate()
    End Sub

    Public Sub SetMaximum(ByVal NewMax As Long)
        If NewMax = mMaxValue Then Return
        mMaxValue = NewMax
        RaiseEvent MaxChanged(NewMax)
        Invalidate()
    End Sub

    ''' <summary>
    ''' BackgroundColor, then the filled part in ProgressColor with a HighlightColor sheen on its
    ''' upper half, the percentage (on the filled part when AutoProgressCenter) and StateText.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle = ClientRectangle
        ' The fraction filled: Value between Minimum and Maximum, kept within 0 to 1.
        Dim fraction As Double = 0
        If mMaxValue > mMinValue Then fraction = Math.Max(0, Math.Min(1, (mValue - mMinValue) / (mMaxValue - mMinValue)))
        Dim filled As New Rectangle(0, 0, CInt(r.Width * fraction), r.Height)
        Using b As New SolidBrush(mBackgroundColor)
            g.FillRectangle(b, r)
        End Using
        If filled.Width > 0 Then
            Using b As New SolidBrush(mProgressColor), h As New SolidBrush(Color.FromArgb(90, mHighlightColor))
                g.FillRectangle(b, filled)
                g.FillRectangle(h, filled.X, filled.Y, filled.Width, filled.Height \ 2)
            End Using
        End If
        If mAutoProgressText Then
            DrawText(g, CInt(fraction * 100) & "%", Font, ForeColor, If(mAutoProgressCenter AndAlso filled.Width > 0, filled, r), ContentAlignment.MiddleCenter)
        End If
        DrawText(g, mStateText, Font, ForeColor, r, mStateTextTextAlign)
    End Sub

    ''' <summary>
    ''' Runs once for this class, before the first instance is created.
    ''' </summary>
    Shared Sub New()
        Startup()
    End Sub
End Class
