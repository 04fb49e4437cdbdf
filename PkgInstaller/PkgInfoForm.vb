''' <summary>
''' Shows a package's details and can hand the package to InstallForm. The path comes from the
''' two-argument constructor or, under /view, from the second command-line argument. Closing this
''' form exits the whole application, and that also ends the program after a handed-on install
''' closes.
''' </summary>
Public Class PkgInfoForm
    Private m_pxlfile As String = ""
    Private m_softType As enmSoftType = enmSoftType.Pxl
    Private m_type As Integer = 1

    ''' <summary>
    ''' Type 1 hides btnDownLoadPath and type 2 disables uninstalling; other values leave the
    ''' buttons as designed.
    ''' </summary>
    Public Sub New(ByVal type As Integer, ByVal pxlfile As String)
        m_type = type
        m_pxlfile = pxlfile
        InitializeComponent()
        If m_type = 1 Then
            btnDownLoadPath.Visible = False
        ElseIf m_type = 2 Then
            m_pxlfile = pxlfile
            btn_Uninstall.Enabled = False
        End If
        AddHandler Me.Load, AddressOf PkgInfoForm_Load
    End Sub

    Public Sub New()
        InitializeComponent()
        If m_type = 1 Then
            btnDownLoadPath.Visible = False
        End If
        AddHandler Me.Load, AddressOf PkgInfoForm_Load
    End Sub

    Private Sub PkgInfoForm_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' Index 1 because index 0 holds the /view switch.
        If m_pxlfile = "" AndAlso My.Application.CommandLineArgs.Count > 1 Then
            m_pxlfile = My.Application.CommandLineArgs(1)
        End If
        If Not IO.File.Exists(m_pxlfile) Then
            lbl_Info.Text = "Package not found: " & m_pxlfile
            btn_Install.Enabled = False
            Return
        End If
        lbl_Info.Text = ReadSoftInfo(m_pxlfile).ToString()
    End Sub

    ''' <summary>
    ''' Hands the package to InstallForm; this form closes, and so ends the program, with it.
    ''' </summary>
    Private Sub btn_Install_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Install.Click
        InstallForm.HandOn(Me, m_pxlfile)
    End Sub

    Private Sub btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Application.Exit closes every open form, including an install started from here.
    ''' </summary>
    Private Sub PkgInfoForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub
End Class
