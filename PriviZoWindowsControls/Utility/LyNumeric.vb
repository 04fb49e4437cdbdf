' Declares LyNumeric in the Utility namespace as a class with no members.
Namespace Utility
Public Class LyNumeric

End Class
End Namespace
