Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Some of this board's handlers ask the board for Me.chiffrage: the table is the one that all
    ''' four boards share.
    ''' </summary>
    Public Sub chiffrage()
        chiffrages.chiffrage()
    End Sub
End Class
