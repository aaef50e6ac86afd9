Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle39_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle39_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle40_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle41_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_1 As AxTransPicture.AxTransPictureCtl
End Class
