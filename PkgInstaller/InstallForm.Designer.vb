<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InstallForm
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
        Me.components = New System.ComponentModel.Container()
        Me.lbl_Status = New System.Windows.Forms.Label()
        Me.pic_icon = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnYes = New System.Windows.Forms.Button()
        Me.btnNo = New System.Windows.Forms.Button()
        Me.lbl_Info = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pic_AtiveSync = New System.Windows.Forms.PictureBox()
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_AtiveSync, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.lbl_Info.Size = New System.Drawing.Size(336, 120)
        '
        'pic_AtiveSync
        '
        Me.pic_AtiveSync.Location = New System.Drawing.Point(12, 140)
        Me.pic_AtiveSync.Name = "pic_AtiveSync"
        Me.pic_AtiveSync.Size = New System.Drawing.Size(16, 16)
        Me.pic_AtiveSync.TabStop = False
        Me.pic_AtiveSync.Visible = False
        '
        'lbl_Status
        '
        Me.lbl_Status.Location = New System.Drawing.Point(34, 140)
        Me.lbl_Status.Name = "lbl_Status"
        Me.lbl_Status.Size = New System.Drawing.Size(374, 20)
        '
        'btnYes
        '
        Me.btnYes.Location = New System.Drawing.Point(166, 8)
        Me.btnYes.Name = "btnYes"
        Me.btnYes.Size = New System.Drawing.Size(75, 25)
        Me.btnYes.Text = "Yes"
        '
        'btnNo
        '
        Me.btnNo.Location = New System.Drawing.Point(247, 8)
        Me.btnNo.Name = "btnNo"
        Me.btnNo.Size = New System.Drawing.Size(75, 25)
        Me.btnNo.Text = "No"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(328, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnYes)
        Me.Panel1.Controls.Add(Me.btnNo)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(420, 41)
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'InstallForm
        '
        Me.ClientSize = New System.Drawing.Size(420, 210)
        Me.Controls.Add(Me.pic_icon)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.pic_AtiveSync)
        Me.Controls.Add(Me.lbl_Status)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "InstallForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Install package"
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_AtiveSync, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        AddHandler Me.btnNo.Click, AddressOf Me.btnNo_Click
    End Sub

    Friend WithEvents lbl_Status As System.Windows.Forms.Label
    Friend WithEvents pic_icon As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents pic_AtiveSync As System.Windows.Forms.PictureBox
    Friend WithEvents btnYes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button
End Class
