Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle16_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_3 As AxTransPicture.AxTransPictureCtl
End Class
