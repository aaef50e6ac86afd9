Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle53_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle53_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle54_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle55_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle56_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle57_1 As AxTransPicture.AxTransPictureCtl
End Class
