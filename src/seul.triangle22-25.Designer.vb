Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle22_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle22_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle22_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle22_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle22_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle23_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_4 As AxTransPicture.AxTransPictureCtl
End Class
