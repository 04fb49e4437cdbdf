<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DownLoadForm
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents pic_icon As System.Windows.Forms.PictureBox
    Friend WithEvents progressSche As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSoftInfo As System.Windows.Forms.Label
End Class
