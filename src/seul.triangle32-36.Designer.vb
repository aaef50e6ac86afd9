Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle32_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle32_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle33_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle34_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle35_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle36_1 As AxTransPicture.AxTransPictureCtl
End Class
