Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle46_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle46_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle47_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle48_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle49_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle50_1 As AxTransPicture.AxTransPictureCtl
End Class
