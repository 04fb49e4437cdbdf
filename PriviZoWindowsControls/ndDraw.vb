''' <summary>
''' Drawing shared by the controls: images stretched by ndSplit, and pictures and text placed by a
''' ContentAlignment.
''' </summary>
Public Module ndDraw

    ''' <summary>
    ''' Draws img stretched to r. split is "Width1,Height1,Width2,Height2": the margins of the image
    ''' kept unstretched at the left, top, right and bottom; the middle is stretched.
    ''' </summary>
    Public Sub DrawSplit(ByVal g As Graphics, ByVal img As Image, ByVal split As String, ByVal r As Rectangle)
        If img Is Nothing Then Return
        Dim m() As Integer = {0, 0, 0, 0}
        If Not String.IsNullOrEmpty(split) Then
            Dim p() As String = split.Split(","c)
            For i As Integer = 0 To Math.Min(3, p.Length - 1)
                Integer.TryParse(p(i).Trim(), m(i))
            Next
        End If
        Dim xs() As Integer = {0, m(0), img.Width - m(2), img.Width}
        Dim ys() As Integer = {0, m(1), img.Height - m(3), img.Height}
        Dim xd() As Integer = {r.Left, r.Left + m(0), r.Right - m(2), r.Right}
        Dim yd() As Integer = {r.Top, r.Top + m(1), r.Bottom - m(3), r.Bottom}
        Using a As New Imaging.ImageAttributes()
            a.SetWrapMode(Drawing2D.WrapMode.TileFlipXY) ' no blurred seams at the slices' edges
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    Dim d As Rectangle = Rectangle.FromLTRB(xd(i), yd(j), xd(i + 1), yd(j + 1))
                    If d.Width > 0 AndAlso d.Height > 0 AndAlso xs(i + 1) > xs(i) AndAlso ys(j + 1) > ys(j) Then
                        ' Clipped to d: with a wrap mode, Mono paints a stretched slice past its destination.
                        Dim kept As Drawing2D.GraphicsState = g.Save()
                        g.SetClip(d, Drawing2D.CombineMode.Intersect)
                        g.DrawImage(img, d, xs(i), ys(j), xs(i + 1) - xs(i), ys(j + 1) - ys(j), GraphicsUnit.Pixel, a)
                        g.Restore(kept)
                    End If
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The rectangle of size sz placed in outer by the alignment.
    ''' </summary>
    Friend Function AlignRect(ByVal outer As Rectangle, ByVal sz As Size, ByVal align As ContentAlignment) As Rectangle
        Dim f As StringFormat = AlignFormat(align)
        Dim x As Integer = outer.Left + CInt(f.Alignment) * (outer.Width - sz.Width) \ 2
        Dim y As Integer = outer.Top + CInt(f.LineAlignment) * (outer.Height - sz.Height) \ 2
        Return New Rectangle(x, y, sz.Width, sz.Height)
    End Function

    Friend Function AlignFormat(ByVal align As ContentAlignment) As StringFormat
        Dim f As New StringFormat()
        f.Alignment = If((align And &H222) <> 0, StringAlignment.Center, If((align And &H444) <> 0, StringAlignment.Far, StringAlignment.Near))
        f.LineAlignment = If((align And &H70) <> 0, StringAlignment.Center, If((align And &H700) <> 0, StringAlignment.Far, StringAlignment.Near))
        Return f
    End Function

    ''' <summary>
    ''' r less a room of the given width at the side the alignment points to (none when centred).
    ''' </summary>
    Friend Function TextRoom(ByVal r As Rectangle, ByVal room As Integer, ByVal align As ContentAlignment) As Rectangle
        If (align And &H111) <> 0 Then Return Rectangle.FromLTRB(r.Left + room, r.Top, r.Right, r.Bottom)
        If (align And &H444) <> 0 Then Return Rectangle.FromLTRB(r.Left, r.Top, r.Right - room, r.Bottom)
        Return r
    End Function

    Friend Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal color As Color, ByVal r As RectangleF, ByVal align As ContentAlignment)
        If String.IsNullOrEmpty(text) Then Return
        Using b As New SolidBrush(color)
            g.DrawString(text, font, b, r, AlignFormat(align))
        End Using
    End Sub

    Friend Sub DrawIcon(ByVal g As Graphics, ByVal icon As Image, ByVal r As Rectangle, ByVal align As ContentAlignment)
        If icon IsNot Nothing Then g.DrawImage(icon, AlignRect(r, icon.Size, align))
    End Sub

    ''' <summary>
    ''' The picture of a six-image check or radio button, images given as checked, checked hover,
    ''' checked down, unchecked, unchecked hover, unchecked down: pressed before hovered before
    ''' plain, each missing picture falling back to the next.
    ''' </summary>
    Friend Function StateImage(ByVal checked As Boolean, ByVal down As Boolean, ByVal hover As Boolean, ByVal imgs() As Image) As Image
        Dim i As Integer = If(checked, 0, 3)
        Dim img As Image = If(down, imgs(i + 2), Nothing)
        If img Is Nothing AndAlso hover Then img = imgs(i + 1)
        Return If(img, imgs(i))
    End Function
End Module
