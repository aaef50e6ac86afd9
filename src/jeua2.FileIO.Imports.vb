Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.FileIO


Partial Public Class jeua2
    Inherits Form

#Region "Public"

#End Region

End Class
