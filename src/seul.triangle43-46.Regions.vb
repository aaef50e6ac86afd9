Partial Public Class seul
    Inherits Form

#Region "triangle43"
#End Region

#Region "triangle44"
#End Region

#Region "triangle45"
#End Region

#Region "triangle46"
#End Region

End Class
