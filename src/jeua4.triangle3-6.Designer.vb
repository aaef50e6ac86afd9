Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle6_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle5_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_3 As AxTransPicture.AxTransPictureCtl
End Class
