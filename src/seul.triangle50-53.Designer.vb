Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle50_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle53_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle53_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle53_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle53_4 As AxTransPicture.AxTransPictureCtl
End Class
