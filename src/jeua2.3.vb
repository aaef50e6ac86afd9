Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

End Class
