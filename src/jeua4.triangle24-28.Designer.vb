Partial Class jeua4
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "

    Friend WithEvents triangle28_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle27_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle26_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle25_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle24_5 As AxTransPicture.AxTransPictureCtl
#End Region
End Class
