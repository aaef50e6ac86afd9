Partial Public Class seul
    Inherits System.Windows.Forms.Form

End Class
