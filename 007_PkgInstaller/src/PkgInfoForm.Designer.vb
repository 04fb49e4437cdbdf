<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PkgInfoForm
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pic_icon As System.Windows.Forms.PictureBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents btn_Uninstall As System.Windows.Forms.Button
    Friend WithEvents btn_Install As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnDownLoadPath As System.Windows.Forms.Button
End Class
