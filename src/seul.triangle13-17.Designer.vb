Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle13_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle14_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle15_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_1 As AxTransPicture.AxTransPictureCtl
End Class
