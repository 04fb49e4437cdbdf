' A dialog that closes with DialogResult.Cancel when its close button is clicked.
Partial Public Class iTunesWarningForm
    Inherits System.Windows.Forms.Form

    Public Sub New()


        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub


    Private Sub btn_close_Click(sender As Object, e As EventArgs) Handles btn_close.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
