Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle25_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle28_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle29_1 As AxTransPicture.AxTransPictureCtl

End Class
