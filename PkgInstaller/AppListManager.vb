''' <summary>
''' Holds a filter string, an ndSoftInfo list and two Boolean flags.
''' </summary>
Public Class AppListManager
    Friend m_Filter As String = ""
    Friend m_SoftList As List(Of ndSoftInfo)
    Private m_HasCheckApp As Boolean = False

    Private m_isLoadingSoft As Boolean = False
End Class
