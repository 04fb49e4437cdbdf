''' <summary>
''' Outcome codes for adding a repository, ranging from success to an unspecified error.
''' </summary>
Public Enum AddRepositoryResult
    Success
    HasExisted
    InvalidUrl
    UnknownError
End Enum
