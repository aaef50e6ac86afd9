Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle17_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle17_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle18_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle19_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle20_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle20_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle20_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle20_4 As AxTransPicture.AxTransPictureCtl
End Class
