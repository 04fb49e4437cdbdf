<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class iTunesWarningForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    'Windows 窗体设计器所必需的：iTunes 图片、提示信息、安装和关闭按钮。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pic_iTunes = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn_install = New System.Windows.Forms.Button()
        Me.btn_close = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.pic_iTunes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.pic_iTunes)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(360, 88)
        '
        'pic_iTunes
        '
        Me.pic_iTunes.Image = Global.PriviZo.Mobile.iPhone.My.Resources.iTunes
        Me.pic_iTunes.Location = New System.Drawing.Point(12, 12)
        Me.pic_iTunes.Name = "pic_iTunes"
        Me.pic_iTunes.Size = New System.Drawing.Size(64, 64)
        Me.pic_iTunes.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_iTunes.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(88, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(260, 64)
        Me.Label1.Text = "iTunes is not installed or is too old to reach the phone. Install iTunes first."
        '
        'btn_install
        '
        Me.btn_install.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btn_install.Location = New System.Drawing.Point(192, 98)
        Me.btn_install.Name = "btn_install"
        Me.btn_install.Size = New System.Drawing.Size(75, 25)
        Me.btn_install.Text = "Install"
        '
        'btn_close
        '
        Me.btn_close.Location = New System.Drawing.Point(273, 98)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(75, 25)
        Me.btn_close.Text = "Close"
        '
        'iTunesWarningForm
        '
        Me.CancelButton = Me.btn_close
        Me.ClientSize = New System.Drawing.Size(360, 135)
        Me.Controls.Add(Me.btn_install)
        Me.Controls.Add(Me.btn_close)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "iTunesWarningForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "iTunes"
        Me.Panel1.ResumeLayout(False)
        CType(Me.pic_iTunes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pic_iTunes As System.Windows.Forms.PictureBox
    Friend WithEvents btn_install As System.Windows.Forms.Button
    Friend WithEvents btn_close As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
