' My.Resources of the control library: the strongly typed access to Resources.resx.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("PriviZo.Windows.Controls.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The picture of ndTextBase's first side button (the date button), blank, 16 by 16 pixels.
        ''' </summary>
        Friend ReadOnly Property NDDate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NDDate"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
