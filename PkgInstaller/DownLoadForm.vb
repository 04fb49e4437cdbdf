''' <summary>
''' Downloads a package from a link, either passed to the constructor or taken from the first
''' command-line argument, after swapping its scheme for http, and saves it under the output path.
''' WebClient events then drive the form: progress moves the bar, a finished file goes to
''' InstallForm, and a cancelled or failed file is deleted. Cancel stops a busy download, and
''' otherwise closes the form.
''' </summary>
Public Class DownLoadForm
    Private m_fileUrl As String
    Private m_cancel As Boolean
    Private m_fileName As String
    Private m_softwarename As String
    Private m_softwareversion As String
    Private WithEvents m_client As Net.WebClient

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' For a link handed in instead of the command line's first argument.
    ''' </summary>
    Public Sub New(ByVal link As String)
        Me.New()
        m_fileUrl = link
    End Sub

    ''' <summary>
    ''' Downloads the package that the Zenranor:// link names, over http, into g_OutputPath.
    ''' </summary>
    Private Sub DownLoadForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If m_fileUrl Is Nothing Then m_fileUrl = My.Application.CommandLineArgs(0)
        m_fileUrl = "http" & m_fileUrl.Substring(m_fileUrl.IndexOf(":"c))
        Try
            Dim uri As New Uri(m_fileUrl)
            m_fileName = IO.Path.Combine(GetOutputPath(), IO.Path.GetFileName(uri.LocalPath))
            m_softwarename = IO.Path.GetFileNameWithoutExtension(m_fileName)
            lblSoftInfo.Text = m_softwarename
            lbl_Info.Text = "Downloading..."
            m_client = New Net.WebClient()
            m_client.DownloadFileAsync(uri, m_fileName)
        Catch ex As Exception
            DownloadFailed(ex)
        End Try
    End Sub

    Private Sub m_client_DownloadProgressChanged(ByVal sender As Object, ByVal e As Net.DownloadProgressChangedEventArgs) Handles m_client.DownloadProgressChanged
        ' Clamped so the progress bar only ever gets a value from 0 to 100.
        progressSche.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage))
    End Sub

    ''' <summary>
    ''' A complete package goes on to InstallForm; a cancelled or failed one is deleted.
    ''' </summary>
    Private Sub m_client_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles m_client.DownloadFileCompleted
        ' m_cancel is set together with CancelAsync, so a user cancel deletes the partial file and
        ' closes the form rather than showing an error.
        If m_cancel OrElse e.Cancelled Then
            If IO.File.Exists(m_fileName) Then IO.File.Delete(m_fileName)
            Me.Close()
        ElseIf e.Error IsNot Nothing Then
            DownloadFailed(e.Error)
        Else
            progressSche.Value = 100
            InstallForm.HandOn(Me, m_fileName)
        End If
    End Sub

    Private Sub DownloadFailed(ByVal ex As Exception)
        ' m_fileName is still Nothing when the failure came before the path was built, for example
        ' from a bad Uri.
        If m_fileName IsNot Nothing AndAlso IO.File.Exists(m_fileName) Then IO.File.Delete(m_fileName)
        lbl_Info.Text = "The package cannot be downloaded: " & ex.Message
        ' The client is no longer busy at this point, so the button now closes the form.
        btnCancel.Text = "Close"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        If m_client IsNot Nothing AndAlso m_client.IsBusy Then
            m_cancel = True
            m_client.CancelAsync()
        Else
            Me.Close()
        End If
    End Sub
End Class
