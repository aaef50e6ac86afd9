Partial Class seul
    Inherits System.Windows.Forms.Form

    Friend WithEvents triangle57_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle57_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle57_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle57_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle57_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle58_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_4 As AxTransPicture.AxTransPictureCtl
End Class
