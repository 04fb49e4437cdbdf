Imports System.ComponentModel
''' <summary>
''' Check box with separate images for the checked and unchecked states.
''' </summary>
Public Class ndCheckBox
    Inherits CheckBox

    ''' <summary>
    ''' Protected, so derived classes can read and replace the images without going through the
    ''' properties.
    ''' </summary>
    Protected imgCheckedImage As Image
    Protected imgUnCheckImage As Image

    <Category("PriviZo 属性"), _
     Description("背景图片的切割位置（Width1,Height1,Width2,Height2）")> _
     Public Property ndSplit As String


    Public Property ndCheckedImage() As Image
        Get
            Return Me.imgCheckedImage
        End Get
        Set(ByVal value As Image)
            Me.imgCheckedImage = value
        End Set
    End Property

    Public Property ndUnCheckImage() As Image
        Get
            Return Me.imgUnCheckImage
        End Get
        Set(ByVal value As Image)
            Me.imgUnCheckImage = value
        End Set
    End Property


    ''' <summary>
    ''' The image for Checked, stretched by ndSplit into a square at the left, and the text beside
    ''' it; without that image the usual check box.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim img As Image = If(Me.Checked, Me.imgCheckedImage, Me.imgUnCheckImage)
        If img Is Nothing Then
            MyBase.OnPaint(e)
            Return
        End If
        Dim box As New Rectangle(0, 0, Me.Height, Me.Height)
        DrawSplit(e.Graphics, img, Me.ndSplit, box)
        DrawText(e.Graphics, Me.Text, Me.Font, Me.ForeColor, Rectangle.FromLTRB(box.Right + 2, 0, Me.Width, Me.Height), Me.TextAlign)
    End Sub

    ''' <summary>
    ''' Runs once for this class, before the first instance is created.
    ''' </summary>
    Shared Sub New()
        Startup()
    End Sub
End Class
