''' <summary>
''' Refresh progress states numbered 0 to 3, with Error bracketed because it is a keyword.
''' </summary>
Public Enum RefreshingState
    Waiting
    Working
    [Error]
    Completed
End Enum
