Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle19_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle16_2 As AxTransPicture.AxTransPictureCtl
End Class
