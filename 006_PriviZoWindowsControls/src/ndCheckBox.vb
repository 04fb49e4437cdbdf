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
    ''' Runs once for this class, before the first instance is created.
    ''' </summary>
    Shared Sub New()
        Startup()
    End Sub
End Class
