Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle45_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_2 As AxTransPicture.AxTransPictureCtl
End Class
