Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle52_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle52_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle51_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_2 As AxTransPicture.AxTransPictureCtl
End Class
