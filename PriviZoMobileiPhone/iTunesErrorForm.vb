' A dialog that closes with DialogResult.Cancel when its close button is pressed. An error code
' can be given to the second constructor or to the write-only ErrInfoCode property, and is kept in
' errCode.
Partial Public Class iTunesErrorForm
    Inherits System.Windows.Forms.Form

    Private errCode As String
    Public WriteOnly Property ErrInfoCode() As String
        Set(value As String)
            errCode = value
        End Set
    End Property

    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    ''' <summary>
    ''' The code is stored before InitializeComponent runs, so it is already set during designer
    ''' initialization.
    ''' </summary>
    Public Sub New(codeErr As String)

        ' 此调用是设计器所必需的。
        errCode = codeErr
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub

    Private Sub btn_close_Click(sender As Object, e As EventArgs) Handles btn_close.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
