''' <summary>
''' Two form styles, where Detail is 0 and Mainly is 1 by default.
''' </summary>
Friend Enum FormStyle
    Detail
    Mainly
End Enum
