Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle20_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle20_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle11_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle12_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle21_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle22_1 As AxTransPicture.AxTransPictureCtl
End Class
