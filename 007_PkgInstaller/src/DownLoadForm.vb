Public Class DownLoadForm
    Private m_fileUrl As String
    Private m_cancel As Boolean
    Private m_fileName As String
    Private m_softwarename As String
    Private m_softwareversion As String
End Class
