Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle10_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_6 As AxTransPicture.AxTransPictureCtl
End Class
