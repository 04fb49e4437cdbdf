<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PkgInfoForm
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pic_icon = New System.Windows.Forms.PictureBox()
        Me.lbl_Info = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnDownLoadPath = New System.Windows.Forms.Button()
        Me.btn_Uninstall = New System.Windows.Forms.Button()
        Me.btn_Install = New System.Windows.Forms.Button()
        Me.btn_OK = New System.Windows.Forms.Button()
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pic_icon
        '
        Me.pic_icon.Location = New System.Drawing.Point(12, 12)
        Me.pic_icon.Name = "pic_icon"
        Me.pic_icon.Size = New System.Drawing.Size(48, 48)
        Me.pic_icon.TabStop = False
        '
        'lbl_Info
        '
        Me.lbl_Info.Location = New System.Drawing.Point(72, 12)
        Me.lbl_Info.Name = "lbl_Info"
        Me.lbl_Info.Size = New System.Drawing.Size(336, 140)
        '
        'btnDownLoadPath
        '
        Me.btnDownLoadPath.Location = New System.Drawing.Point(4, 8)
        Me.btnDownLoadPath.Name = "btnDownLoadPath"
        Me.btnDownLoadPath.Size = New System.Drawing.Size(100, 25)
        Me.btnDownLoadPath.Text = "Download path"
        '
        'btn_Uninstall
        '
        Me.btn_Uninstall.Location = New System.Drawing.Point(166, 8)
        Me.btn_Uninstall.Name = "btn_Uninstall"
        Me.btn_Uninstall.Size = New System.Drawing.Size(75, 25)
        Me.btn_Uninstall.Text = "Uninstall"
        '
        'btn_Install
        '
        Me.btn_Install.Location = New System.Drawing.Point(247, 8)
        Me.btn_Install.Name = "btn_Install"
        Me.btn_Install.Size = New System.Drawing.Size(75, 25)
        Me.btn_Install.Text = "Install"
        '
        'btn_OK
        '
        Me.btn_OK.Location = New System.Drawing.Point(328, 8)
        Me.btn_OK.Name = "btn_OK"
        Me.btn_OK.Size = New System.Drawing.Size(75, 25)
        Me.btn_OK.Text = "OK"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnDownLoadPath)
        Me.Panel1.Controls.Add(Me.btn_Uninstall)
        Me.Panel1.Controls.Add(Me.btn_Install)
        Me.Panel1.Controls.Add(Me.btn_OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(420, 41)
        '
        'PkgInfoForm
        '
        Me.AcceptButton = Me.btn_OK
        Me.ClientSize = New System.Drawing.Size(420, 200)
        Me.Controls.Add(Me.pic_icon)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "PkgInfoForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Package information"
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        AddHandler Me.btn_OK.Click, AddressOf Me.btn_OK_Click
    End Sub

    Friend WithEvents pic_icon As System.Windows.Forms.PictureBox
    Friend WithEvents btn_OK As System.Windows.Forms.Button
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents btn_Uninstall As System.Windows.Forms.Button
    Friend WithEvents btn_Install As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnDownLoadPath As System.Windows.Forms.Button
End Class
