Imports System.Reflection
Imports PriviZo.Windows.Controls
Imports Xunit

''' <summary>
''' 006's controls placed on a form as a form's developer does; mouse, key and focus events are
''' fed to the controls' own handlers.
''' </summary>
Public Class ControlsTests

    ''' <summary>
    ''' Looks up the protected On… method by name on the control's runtime type, inherited ones
    ''' included, and calls it, so the control's overrides run as if Windows had raised the event. A
    ''' misspelt name gives Nothing from GetMethod, and Invoke then throws.
    ''' </summary>
    Private Shared Sub Fire(ByVal c As Control, ByVal handler As String, ByVal e As EventArgs)
        c.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
    End Sub

    ''' <summary>A 10x10 picture: a 3-pixel frame in one colour around a square of another.</summary>
    Private Shared Function Picture(ByVal frame As Color, ByVal middle As Color) As Bitmap
        ' The frame is exactly 3 pixels wide on every side: Clear paints all 10x10 in the frame
        ' colour, then columns and rows 3 to 6 are filled with the middle colour. With ndSplit
        ' "3,3,3,3" the kept margins match the frame, so the frame stays black and only the middle
        ' colour is stretched.
        Dim b As New Bitmap(10, 10)
        Using g As Graphics = Graphics.FromImage(b), br As New SolidBrush(middle)
            g.Clear(frame)
            g.FillRectangle(br, 3, 3, 4, 4)
        End Using
        Return b
    End Function

    Private Shared Function Shown(ByVal c As Control) As Bitmap
        ' DrawToBitmap renders the control's own painting off screen, so the control needs no form
        ' or visible window. A zero width or height makes the Bitmap constructor throw.
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    Private Shared Function Same(ByVal a As Color, ByVal b As Color) As Boolean
        ' Each of red, green and blue may differ by up to 7, and alpha is ignored. This absorbs
        ' the blending from interpolation and anti-aliasing. For example, (250, 4, 0) still counts
        ' as Color.Red.
        Return Math.Abs(CInt(a.R) - b.R) < 8 AndAlso Math.Abs(CInt(a.G) - b.G) < 8 AndAlso Math.Abs(CInt(a.B) - b.B) < 8
    End Function

    Private Shared Function Inner(Of T As Control)(ByVal c As Control, ByVal name As String) As T
        ' Searches every nested level by control Name. No match throws on the (0) index, and a
        ' control of another type throws on the cast.
        Return CType(c.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Sets the control's ndToolTip twice; True when the first ToolTip was released.</summary>
    Private Shared Function ReleasesOldToolTip(ByVal c As Object) As Boolean
        ' The parameter is Object, so ndToolTip and the field lookup are late-bound and work for
        ' any control that has both. The field is read after the first set, so the handler is
        ' attached to the ToolTip made for "first". The result is True only if setting "second"
        ' disposed that object.
        c.ndToolTip = "first"
        Dim released As Boolean = False
        AddHandler CType(c.GetType().GetField("m_ToolTipControl", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c), ToolTip).Disposed, Sub() released = True
        c.ndToolTip = "second"
        Return released
    End Function

    <Fact>
    Public Sub NdButtonShowsEachStateStretchedBySplitAndClicks()
        Using f As New Form()
            Dim b As New ndButton()
            b.ndImageMouseLeave = Picture(Color.Black, Color.Red)
            b.ndImageMouseHover = Picture(Color.Black, Color.Lime)
            b.ndImageMouseDown = Picture(Color.Black, Color.Blue)
            b.ndSplit = "3,3,3,3"
            b.Size = New Size(60, 20)
            Dim clicks As Integer = 0
            AddHandler b.Click, Sub() clicks += 1
            f.Controls.Add(b)
            ' The button is cast to PictureBox and its Image is read, so the states are checked in
            ' the composed picture rather than in a paint pass. The lambda reads Image again on
            ' each call and sees the picture of the current state.
            Dim shows = Function() CType(CType(b, PictureBox).Image, Bitmap)
            ' The frame stays 3 pixels at every side; the middle fills the rest.
            Assert.True(Same(shows().GetPixel(1, 1), Color.Black))
            ' (58,18) lies in the bottom-right 3-pixel margin of the 60x20 button (columns 57–59,
            ' rows 17–19). It stays frame-coloured after stretching.
            Assert.True(Same(shows().GetPixel(58, 18), Color.Black))
            ' (10,10) falls in the stretched middle, which draws from source columns 3 to 6 only,
            ' so it is the middle colour.
            Assert.True(Same(shows().GetPixel(10, 10), Color.Red))
            Fire(b, "OnMouseEnter", EventArgs.Empty)
            Assert.True(Same(shows().GetPixel(30, 10), Color.Lime))
            ' A left-button press outranks hover, so the picture turns blue while the mouse is
            ' still over the button.
            Fire(b, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.True(Same(shows().GetPixel(30, 10), Color.Blue))
            Fire(b, "OnClick", EventArgs.Empty)
            Assert.Equal(1, clicks)
            ' Leaving resets both hover and press, so the plain picture returns.
            Fire(b, "OnMouseLeave", EventArgs.Empty)
            Assert.True(Same(shows().GetPixel(30, 10), Color.Red))
            ' The text is composed onto the picture.
            b.ndTextColor = Color.White
            b.ndText = "WWWW"
            Dim white As Integer = 0
            For x As Integer = 0 To 59
                ' The row is counted only where both R and G are above 200. This excludes the red
                ' middle (G is 0) and the black frame, so only the white text's pixels count.
                If shows().GetPixel(x, 10).R > 200 AndAlso shows().GetPixel(x, 10).G > 200 Then white += 1
            Next
            Assert.True(white > 0)
            Assert.True(ReleasesOldToolTip(b))
            ' ndAutoSize set first, as the designer writes it: the button takes its picture's size.
            Dim sized As New ndButton()
            sized.ndAutoSize = True
            sized.ndImageMouseLeave = Picture(Color.Black, Color.Red)
            f.Controls.Add(sized)
            ' The size is exactly the 10x10 picture, with no room added for text.
            Assert.Equal(New Size(10, 10), sized.Size)
        End Using
    End Sub

    <Fact>
    Public Sub NdCheckBoxDrawsTheImageOfItsState()
        Dim c As New ndCheckBox()
        c.ndCheckedImage = Picture(Color.Black, Color.Lime)
        c.ndUnCheckImage = Picture(Color.Black, Color.Red)
        c.ndSplit = "3,3,3,3"
        c.Size = New Size(100, 20)
        c.BackColor = Color.White
        ' Checked defaults to False, so the unchecked picture is drawn first.
        Assert.True(Same(Shown(c).GetPixel(10, 10), Color.Red))
        c.Checked = True
        Assert.True(Same(Shown(c).GetPixel(10, 10), Color.Lime))
        Assert.True(Same(Shown(c).GetPixel(1, 1), Color.Black))
        ' The image stretched to the 20x20 box at the left paints nothing past it.
        Assert.True(Same(Shown(c).GetPixel(20, 10), Color.White))
    End Sub

    <Fact>
    Public Sub NdCheckButtonPicksItsImageByCheckedHoverAndPress()
        Dim c As New ndCheckButton()
        c.ndImageChecked = Picture(Color.Black, Color.Lime)
        c.ndImageCheckedMouseHover = Picture(Color.Black, Color.Yellow)
        c.ndImageUnChecked = Picture(Color.Black, Color.Red)
        c.ndImageUnCheckedMouseDown = Picture(Color.Black, Color.Blue)
        c.Size = New Size(40, 20)
        ' No split is set, so the whole 10x10 picture is stretched to 40x20. (20,10) maps to
        ' source (5,5), in the red middle.
        Assert.True(Same(Shown(c).GetPixel(20, 10), Color.Red))
        Fire(c, "OnMouseEnter", EventArgs.Empty)
        Fire(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' Unchecked, hovered and pressed: the unchecked pressed picture outranks hover.
        Assert.True(Same(Shown(c).GetPixel(20, 10), Color.Blue))
        ' Checked and pressed, with no pressed picture: the hover picture, as the mouse is over it.
        c.Checked = True
        Assert.True(Same(Shown(c).GetPixel(20, 10), Color.Yellow))
        Fire(c, "OnMouseLeave", EventArgs.Empty)
        Fire(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' After leave and release, neither hover nor press applies, so the plain checked picture
        ' shows.
        Assert.True(Same(Shown(c).GetPixel(20, 10), Color.Lime))
        Using f As New Form()
            f.Controls.Add(c)
            c.ndAutoSize = True
            ' The size follows the 10x10 picture once the control sits on a form with ndAutoSize
            ' on.
            Assert.Equal(New Size(10, 10), c.Size)
        End Using
    End Sub

    <Fact>
    Public Sub NdRadioButtonWritesCheckedTextInItsColourAfterPadLeft()
        Dim r As New ndRadioButton()
        ' Both images are blank, fully transparent bitmaps, so any red pixel can only come from
        ' the text.
        r.ndImageChecked = New Bitmap(10, 10)
        r.ndImageUnChecked = New Bitmap(10, 10)
        r.ForeColor = Color.Black
        r.ForeColor_Checked = Color.Red
        r.PadLeft = 50
        r.Text = "MMMM"
        r.TextAlign = ContentAlignment.MiddleLeft
        r.Size = New Size(120, 20)
        r.Checked = True
        Dim red As Integer = 0, before As Integer = 0
        Dim shot As Bitmap = Shown(r)
        For x As Integer = 0 To 119
            For y As Integer = 0 To 19
                Dim p As Color = shot.GetPixel(x, y)
                ' Strong red with little green marks the text drawn in ForeColor_Checked. A black
                ' ForeColor would not pass this test, so the count also shows that the checked
                ' colour is used.
                If p.R > 150 AndAlso p.G < 80 Then
                    red += 1
                    If x < 50 Then before += 1
                End If
            Next
        Next
        Assert.True(red > 0)
        ' No red pixel lies left of x = 50, so the text starts after PadLeft.
        Assert.Equal(0, before)
        Assert.True(ReleasesOldToolTip(r))
    End Sub

    <Fact>
    Public Sub NdLabelDrawsItsIconUnlessHiddenAndAShadow()
        Dim l As New ndLabel()
        ' Frame and middle are both blue, so the icon is a solid 10x10 blue square.
        l.ndIconImage = Picture(Color.Blue, Color.Blue)
        l.ndIconImageAlign = ContentAlignment.MiddleLeft
        l.BackColor = Color.White
        l.Size = New Size(80, 20)
        ' With MiddleLeft, the icon's x is the left edge and its y is (20 - 10) \ 2 = 5. It covers
        ' rows 5 to 14, so (5,10) falls inside it.
        Assert.True(Same(Shown(l).GetPixel(5, 10), Color.Blue))
        l.ndHideImage = True
        Assert.True(Same(Shown(l).GetPixel(5, 10), Color.White))
        l.Text = "MMMM"
        l.ForeColor = Color.Red
        ' Without a shadow, only red text lies on white. Its anti-aliased pixels keep R near 255,
        ' so Greys finds none.
        Assert.Equal(0, Greys(Shown(l)))
        l.ndShadow = True
        ' The shadow is a grey copy of the text, so neutral dark pixels now appear.
        Assert.True(Greys(Shown(l)) > 0)
    End Sub

    <Fact>
    Public Sub NdLabelAutoSizeMakesRoomForItsIcon()
        Using f As New Form()
            Dim l As New ndLabel()
            f.Controls.Add(l)
            l.ndAutoSize = True
            l.Text = "Right status"
            Dim textOnly As Integer = l.Width
            ' Setting the icon with AutoSize on resizes the label to its preferred size, which
            ' adds exactly the icon's 16-pixel width.
            l.ndIconImage = New Bitmap(16, 16)
            Assert.Equal(textOnly + 16, l.Width)
            l.ndHideImage = True
            ' Hiding the icon drops its width from the preferred size, so the label returns to the
            ' text-only width.
            Assert.Equal(textOnly, l.Width)
        End Using
    End Sub

    ''' <summary>The pixels neither white nor tinted: the shadow's, not the red text's.</summary>
    Private Shared Function Greys(ByVal b As Bitmap) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                Dim p As Color = b.GetPixel(x, y)
                ' A pixel counts when R is under 200 and R, G and B are within 10 of each other.
                ' That means neutral grey or black. White fails the R test, and red text fails the
                ' R-to-G test. For example, Gray (128,128,128) counts, but (255,120,120) does not.
                If p.R < 200 AndAlso Math.Abs(CInt(p.R) - p.G) < 10 AndAlso Math.Abs(CInt(p.G) - p.B) < 10 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub NdProgressBarAnnouncesItsValueAndFillsThatPart()
        Dim p As New ndProgressBar()
        p.Size = New Size(100, 20)
        Dim values As New List(Of Long)
        AddHandler p.ValueChanged, Sub(v) values.Add(v)
        ' These defaults are checked before anything is set.
        Assert.Equal(Color.FromArgb(0, 211, 40), p.ProgressColor)
        Assert.True(p.AutoProgressText)
        p.SetMaximum(200)
        p.SetValue(100)
        ' Setting the same value again raises no second event, so values holds a single 100.
        p.SetValue(100)
        Assert.Equal(New Long() {100}, values.ToArray())
        Dim shot As Bitmap = Shown(p)
        ' Value 100 of maximum 200 fills the left half, so a pixel near the left edge shows
        ' ProgressColor and one near the right shows BackgroundColor.
        Assert.True(Same(shot.GetPixel(2, 18), p.ProgressColor))
        Assert.True(Same(shot.GetPixel(97, 18), p.BackgroundColor))
        p.SetMinimum(100)
        ' Raising the minimum to 100 leaves the value equal to the minimum, so nothing is filled.
        Assert.True(Same(Shown(p).GetPixel(2, 18), p.BackgroundColor))
    End Sub

    <Fact>
    Public Sub NdTextBaseSideButtonsTellWhichWasClicked()
        Dim t As New ndTextc()
        t.ndButton2 = True
        t.ndButtonMore = True
        t.Size = New Size(200, 24)
        Dim flags As String = "", more As Integer = 0
        ' The handler gets the three side-button flags in order, and they are joined into one
        ' string. Exactly one should be True: the flag of the clicked button.
        AddHandler t.ndButtonClick, Sub(s, b1, b2, b3, e) flags = String.Join(",", b1, b2, b3)
        AddHandler t.ndButtonMoreClick, Sub() more += 1
        Assert.True(Inner(Of Button)(t, "m_Button2").Visible)
        ' Only the buttons whose properties are switched on are visible. Button1 was not.
        Assert.False(Inner(Of Button)(t, "m_Button1").Visible)
        Inner(Of Button)(t, "m_Button2").PerformClick()
        Assert.Equal("False,True,False", flags)
        ' ndClickButton also records the last side button clicked, by name.
        Assert.Equal("button2", t.ndClickButton)
        Inner(Of Button)(t, "m_ButtonMore").PerformClick()
        Assert.Equal(1, more)
        ' Button1 without an image of its own shows the library's NDDate picture; a custom image shows on its button.
        t.ndButton1 = True
        t.ndButtonImg2 = Picture(Color.Black, Color.Red)
        t.Height = 30
        Assert.NotNull(Inner(Of Button)(t, "m_Button1").Image)
        Assert.Same(t.ndButtonImg2, Inner(Of Button)(t, "m_Button2").Image)
        ' A context menu given to the control is the one its text box shows.
        Dim menu As New ContextMenu()
        t.ContextMenu = menu
        Assert.Same(menu, Inner(Of TextBox)(t, "m_TextBox").ContextMenu)
        ' The border: one frame in ndBRColor1, and for Fixed3D a second one inside in ndBRColor2.
        Assert.True(Same(Shown(t).GetPixel(0, 10), Color.RoyalBlue))
        ' With the default border style, there is no inner frame in column 1.
        Assert.False(Same(Shown(t).GetPixel(1, 10), Color.Orange))
        t.BorderStyle = ndTextBase.ndBorderStyle.Fixed3D
        Assert.True(Same(Shown(t).GetPixel(1, 10), Color.Orange))
    End Sub

    <Fact>
    Public Sub NdTextcMovesFocusByItsAutoTabBitsAndKeepsMaxLength()
        Using f As New Form()
            Dim before As New TextBox(), t As New ndTextc(), after As New TextBox()
            f.Controls.AddRange(New Control() {before, t, after})
            before.TabIndex = 0 : t.TabIndex = 1 : after.TabIndex = 2
            ' The form is shown because focus can only move between controls of a visible form.
            f.Show()
            Dim box As TextBox = Inner(Of TextBox)(t, "m_TextBox")
            t.Select()
            Fire(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' With the default ndAutoTab, Enter moves focus to the next control in tab order.
            Assert.Same(after, f.ActiveControl)
            t.ndAutoTab = ndTextc.AutoTabType.Up
            t.Select()
            Fire(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            ' With ndAutoTab set to Up alone, Enter no longer moves focus, but the Up key moves it
            ' to the previous control.
            Assert.Same(t, f.ActiveControl)
            Fire(box, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Assert.Same(before, f.ActiveControl)
            t.ndMaxLength = 3
            t.Text = "abc"
            Assert.Equal("abc", t.ndTextBind)
            Dim key As New KeyPressEventArgs("d"c)
            Fire(box, "OnKeyPress", key)
            ' The text is already at ndMaxLength, so a fourth character is refused by marking the
            ' key press handled.
            Assert.True(key.Handled)
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when the typed character would be accepted, that is, when the control left the
    ''' key press unhandled. The text and caret are set first because the checks depend on the text
    ''' and on where the character goes.
    ''' </summary>
    Private Shared Function Typed(ByVal t As ndTextn, ByVal text As String, ByVal at As Integer, ByVal c As Char) As Boolean
        t.Text = text
        t.SelectionStart = at
        Dim key As New KeyPressEventArgs(c)
        Fire(Inner(Of TextBox)(t, "m_TextBox"), "OnKeyPress", key)
        Return Not key.Handled
    End Function

    Private Shared Function Left(ByVal t As ndTextn, ByVal text As String) As String
        t.Text = text
        ' Leaving is simulated through the inner text box's lost-focus handler, which is when the
        ' control reformats its text.
        Fire(Inner(Of TextBox)(t, "m_TextBox"), "OnLostFocus", EventArgs.Empty)
        Return t.Text
    End Function

    <Fact>
    Public Sub NdTextnFormatsOnLeavingAndRefusesLetters()
        Dim t As New ndTextn()
        t.ndCommaFg = True
        Assert.False(Typed(t, "12", 2, "a"c))
        ' Leaving rounds the value to two decimals and adds thousands separators: 1234.567 becomes
        ' 1,234.57.
        Assert.Equal("1,234.57", Left(t, "1234.567"))
        ' ndTextBind keeps the unrounded value, even though the text shows 1,234.57.
        Assert.Equal(1234.567D, t.ndTextBind)
        Fire(Inner(Of TextBox)(t, "m_TextBox"), "OnGotFocus", EventArgs.Empty)
        ' Regaining focus removes the separators but keeps the rounded text.
        Assert.Equal("1234.57", t.Text)
    End Sub

    <Fact>
    Public Sub NdTextnRoundsByItsMode()
        Dim t As New ndTextn()
        t.ndRoundMode = ndTextn.RoundModeEnum.Round
        ' 1.235 becomes 1.24 under Round. Here ndTextBind holds the rounded value too.
        Assert.Equal("1.24", Left(t, "1.235"))
        Assert.Equal(1.24D, t.ndTextBind)
        t.ndRoundMode = ndTextn.RoundModeEnum.Round_Ceiling
        ' Ceiling rounds up even from 1.231. Floor rounds down even from 1.239.
        Assert.Equal("1.24", Left(t, "1.231"))
        t.ndRoundMode = ndTextn.RoundModeEnum.Round_Floor
        Assert.Equal("1.23", Left(t, "1.239"))
        t.ndDecimalCount = 0
        ' Text that is not a number becomes 0 on leaving, shown with ndDecimalCount places, here
        ' none.
        Assert.Equal("0", Left(t, "abc"))
    End Sub

    <Fact>
    Public Sub NdTextnTakesOneLeadingMinusAndOneDecimalPoint()
        Dim t As New ndTextn()
        Assert.True(Typed(t, "12", 0, "-"c))
        ' A minus is taken only at position 0 and only when the text has none yet.
        Assert.False(Typed(t, "12", 1, "-"c))
        Assert.False(Typed(t, "-12", 0, "-"c))
        Assert.True(Typed(t, "12", 2, "."c))
        ' A second decimal point is refused.
        Assert.False(Typed(t, "1.2", 3, "."c))
        t.ndMinus = False
        Assert.False(Typed(t, "12", 0, "-"c))
        t.ndKeysFunType = ndTextn.NotKeyInCodeEnum.DotNot
        Assert.False(Typed(t, "12", 2, "."c))
        t.ndMaxLength = 2
        ' The length limit applies to digits too: "12" is already 2 long.
        Assert.False(Typed(t, "12", 2, "3"c))
    End Sub

    <Fact>
    Public Sub NdLayoutContainerButtonsSpliterAndInfoPanel()
        Using f As New Form()
            Dim c As New ndLayoutContainer()
            c.Dock = DockStyle.Fill
            f.Controls.Add(c)
            ' The form is shown so the container's child controls are laid out and live.
            f.Show()
            Dim clicked As Object = Nothing, infoVisible As Boolean = True
            ' The event's sender is the inner ndButton itself.
            AddHandler c.Button1_Click, Sub(s, e) clicked = s
            AddHandler c.InfoPanelVisibleChanged, Sub(s, e) infoVisible = e.Visible
            c.Button1 = True
            Dim b1 As ndButton = Inner(Of ndButton)(c, "ndButton1")
            Assert.True(b1.Visible)
            Assert.False(Inner(Of ndButton)(c, "ndButton2").Visible)
            Fire(b1, "OnClick", EventArgs.Empty)
            Assert.Same(b1, clicked)
            Dim spliter As PictureBox = Inner(Of PictureBox)(c, "Spliter")
            Fire(spliter, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 2, 5, 0))
            Fire(spliter, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 52, 5, 0))
            ' The spliter moves by the mouse's x travel. 52 - 2 = 50 is added to Panel1Width,
            ' which started at 200, giving 250.
            Assert.Equal(250, c.Panel1Width)
            Fire(spliter, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, -1000, 5, 0))
            ' A drag far to the left is clamped, so Panel1Width never goes below 0.
            Assert.Equal(0, c.Panel1Width)
            c.Panel1.Visible = False
            ' Hiding Panel1 directly raises InfoPanelVisibleChanged with Visible False, and
            ' InfoPanelVisible follows it.
            Assert.False(infoVisible)
            Assert.False(c.InfoPanelVisible)
        End Using
    End Sub
End Class
