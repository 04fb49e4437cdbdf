<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DownLoadForm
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
        Me.lblSoftInfo = New System.Windows.Forms.Label()
        Me.progressSche = New System.Windows.Forms.ProgressBar()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic_icon
        '
        Me.pic_icon.Location = New System.Drawing.Point(12, 12)
        Me.pic_icon.Name = "pic_icon"
        Me.pic_icon.Size = New System.Drawing.Size(48, 48)
        Me.pic_icon.TabStop = False
        '
        'lblSoftInfo
        '
        Me.lblSoftInfo.Location = New System.Drawing.Point(72, 12)
        Me.lblSoftInfo.Name = "lblSoftInfo"
        Me.lblSoftInfo.Size = New System.Drawing.Size(336, 20)
        '
        'lbl_Info
        '
        Me.lbl_Info.Location = New System.Drawing.Point(72, 36)
        Me.lbl_Info.Name = "lbl_Info"
        Me.lbl_Info.Size = New System.Drawing.Size(336, 36)
        '
        'progressSche
        '
        Me.progressSche.Location = New System.Drawing.Point(12, 80)
        Me.progressSche.Name = "progressSche"
        Me.progressSche.Size = New System.Drawing.Size(396, 20)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(333, 110)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.Text = "Cancel"
        '
        'DownLoadForm
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(420, 145)
        Me.Controls.Add(Me.pic_icon)
        Me.Controls.Add(Me.lblSoftInfo)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.progressSche)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "DownLoadForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download package"
        CType(Me.pic_icon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents pic_icon As System.Windows.Forms.PictureBox
    Friend WithEvents progressSche As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSoftInfo As System.Windows.Forms.Label
End Class
