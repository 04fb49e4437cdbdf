Friend Enum VersionCompare

    GreaterEqual = 0

    ''' <summary>
    ''' Greater, LowerEqual and Lower take 1, 2, 3 by position; reordering changes them.
    ''' </summary>
    Greater

    LowerEqual

    Lower

    ''' <summary>
    ''' Can not compare
    ''' </summary>
    Other = -1
End Enum
