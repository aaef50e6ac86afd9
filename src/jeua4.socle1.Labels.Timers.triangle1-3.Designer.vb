Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle3_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents socle1 As System.Windows.Forms.Panel
    Friend WithEvents scoreIIII As System.Windows.Forms.Label
    Friend WithEvents nomscoreIIII As System.Windows.Forms.Label
    Friend WithEvents nomIIII As System.Windows.Forms.Label
    Friend WithEvents timern1 As System.Windows.Forms.Label
    Friend WithEvents timern2 As System.Windows.Forms.Label
    Friend WithEvents timern3 As System.Windows.Forms.Label
    Friend WithEvents timern4 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
End Class
