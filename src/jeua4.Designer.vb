Partial Class jeua4
    Inherits System.Windows.Forms.Form

    'Interface graphique remarquez avec ses petits boutons en haut à gauche pour le plein écran
    'et X pour quitter , A propos du programme et bien sûr où il écrit le score... ce sont les 
    'mêmes à chaque jeu.

    Public Sub New()
        _mouseDown = False
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents nomIII As System.Windows.Forms.Label
    Friend WithEvents nomI As System.Windows.Forms.Label
    Friend WithEvents scoreIII As System.Windows.Forms.Label
    Friend WithEvents nomscoreIII As System.Windows.Forms.Label
    Friend WithEvents scorepc As System.Windows.Forms.Label
    Friend WithEvents scorenom As System.Windows.Forms.Label
    Friend WithEvents scoreII As System.Windows.Forms.Label
    Friend WithEvents scoreI As System.Windows.Forms.Label
    Friend WithEvents nomscoreI As System.Windows.Forms.Label
    Friend WithEvents nomscoreII As System.Windows.Forms.Label
    Friend WithEvents nomII As System.Windows.Forms.Label
    Friend WithEvents nom1 As System.Windows.Forms.Label
    Friend WithEvents signe As System.Windows.Forms.Label
    Friend WithEvents compteur As System.Windows.Forms.Label
    Friend WithEvents compteurtr1 As System.Windows.Forms.Label
    Friend WithEvents triangle56_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_6 As AxTransPicture.AxTransPictureCtl

End Class
