''' <summary>
''' Progress of a repository refresh, carried by RepoManager.RepositoryRefreshing.
''' </summary>
Public Class RefreshingEventArgs
    Inherits EventArgs

    Public Property State As RefreshingState
End Class
