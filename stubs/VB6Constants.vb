' Stand-in for the VB6 mouse button constants that the tile handlers compare e.button with
' (the VB6 runtime's vbLeftButton / vbRightButton and the VB6 compatibility library's
' MouseButtonConstants), neither of which is on this machine.
Namespace Global.VBRUN
    Public Enum VbMouseButtonConstants As Short
        vbLeftButton = 1
        vbRightButton = 2
    End Enum
End Namespace

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public Enum MouseButtonConstants As Short
        LeftButton = 1
        RightButton = 2
    End Enum
End Namespace
