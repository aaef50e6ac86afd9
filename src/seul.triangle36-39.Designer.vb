Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle36_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle36_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle36_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle36_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle36_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle37_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle38_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle39_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle39_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle39_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle39_4 As AxTransPicture.AxTransPictureCtl
End Class
