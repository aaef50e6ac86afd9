Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle29_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle29_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle29_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle29_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle29_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle30_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle31_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle32_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle32_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle32_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle32_4 As AxTransPicture.AxTransPictureCtl
End Class
