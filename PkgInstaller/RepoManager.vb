' Manages refreshing repositories. It has a private constructor with a shared instance and lock, a
' shared cancel flag, counters of total and remaining repositories, and an event that reports
' refresh progress.
Imports System.Runtime.Serialization.Formatters.Binary

Public Class RepoManager
    Private reposTotalCount As Integer
    Private reposLeftCount As Integer

    Private Shared m_isCancelUpdate As Boolean

    ''' <summary>
    ''' 更新进度汇报事件
    ''' </summary>
    Public Event RepositoryRefreshing As EventHandler(Of RefreshingEventArgs)

    Private Shared instance As RepoManager
    Private Shared ReadOnly locker As New Object

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Bundles one Repository, its progress arguments and the owning manager.
    ''' </summary>
    Private Class ThreadWorker
        Public Sub New(ByVal repo As Repository, ByVal args As RefreshingEventArgs, ByVal repoManager As RepoManager)
            Me.repo = repo
            Me.args = args
            Me.repoManager = repoManager
        End Sub

        Private repo As Repository
        Private args As RefreshingEventArgs
        Private repoManager As RepoManager
    End Class

    ''' <summary>
    ''' Assigns and returns the value, so an assignment can sit inside an expression such as a loop
    ''' condition.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class
