' Declares the fields of a Windows Forms window: labels for scores, names, a sign and counters, a
' set of triangle picture controls built on the AxTransPicture ActiveX wrapper, four Point fields,
' and an import of the user32 BlockInput function. As a partial class, these members join the
' class's other partial declarations in one compiled type.
Imports System.Media
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of the class attach to these labels' events through a Handles
    ''' clause.
    ''' </summary>
    Friend WithEvents scorepc As System.Windows.Forms.Label
    Friend WithEvents scorenom As System.Windows.Forms.Label
    Friend WithEvents scoreII As System.Windows.Forms.Label
    Friend WithEvents scoreI As System.Windows.Forms.Label
    Friend WithEvents nomscoreI As System.Windows.Forms.Label
    Friend WithEvents nomscoreII As System.Windows.Forms.Label
    Friend WithEvents nom1 As System.Windows.Forms.Label
    Friend WithEvents signe As System.Windows.Forms.Label
    Friend WithEvents compteur As System.Windows.Forms.Label
    Friend WithEvents compteurtr1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Each triangle is a separate field of the ActiveX TransPicture control type, named by two
    ''' numbers joined with an underscore.
    ''' </summary>
    Friend WithEvents triangle56_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle59_5 As AxTransPicture.AxTransPictureCtl

    Dim MouseCurrentPos As Point
    Dim MouseNewPos As Point
    Dim formPos As Point
    Dim formNewPos As Point
    ''' <summary>
    ''' A Declare statement is implicitly Shared, so this is callable without an instance. A nonzero
    ''' argument blocks keyboard and mouse input from reaching applications, and zero releases the
    ''' block. A zero return means the call failed.
    ''' </summary>
    Public Declare Function BlockInput Lib "user32" (ByVal fBlockIt As Integer) As Integer

End Class
