' Stand-in for the Windows shell's opening of a document with the program the desktop associates
' with it, which the settings' Aide Video asks for with Process.Start("alvatrapc.wmv"). Mono on
' Linux tries to run the file itself instead, so there the desktop's own opener, xdg-open, is
' asked; on Windows the shell opens it as before.
Public Class Process
    Public Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return System.Diagnostics.Process.Start(fileName)
        Return System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("xdg-open", """" & fileName & """") With {.UseShellExecute = False})
    End Function
End Class
