' Stand-in for Startup(): in the shipped build this start routine was injected by the tool that
' protected it, and it is not part of this project's source. This stand-in does nothing; it only
' lets the classes whose shared constructors call it run. Linked into 006 and 007.
Friend Module StartupStandIn
    Friend Sub Startup()
    End Sub
End Module
