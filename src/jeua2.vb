' Declares part of a Windows Forms form class. Because the class is Partial, its other parts are
' merged with this one at compile time. This part holds labels and a large set of
' AxTransPictureCtl controls as event-capable fields, four private Point fields, and an import of
' the user32 BlockInput function. No logic runs here; code in the class's other parts works
' through these members.
Imports System.Windows.Forms
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is Friend WithEvents, so handlers elsewhere in the class can attach with
    ''' Handles clauses. Assigning a new instance to a field moves those handlers to the new
    ''' instance, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents scorepc As System.Windows.Forms.Label
    Friend WithEvents scorenom As System.Windows.Forms.Label
    Friend WithEvents nomscore2 As System.Windows.Forms.Label
    Friend WithEvents pcscore2 As System.Windows.Forms.Label
    Friend WithEvents pcscore As System.Windows.Forms.Label
    Friend WithEvents nomscore As System.Windows.Forms.Label
    Friend WithEvents nom11 As System.Windows.Forms.Label
    Friend WithEvents nom1 As System.Windows.Forms.Label
    Friend WithEvents signe As System.Windows.Forms.Label
    Friend WithEvents compteur As System.Windows.Forms.Label
    Friend WithEvents compteurtr1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Field order has no effect on layout or z-order, which follow the order in which controls are
    ''' added to the form's Controls collection. If one of these controls is replaced, the field
    ''' name must stay the same, since Handles clauses and other references bind to that name.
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
    Friend WithEvents triangle45_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle42_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle6_5 As AxTransPicture.AxTransPictureCtl

    ''' <summary>
    ''' These value-type Point fields hold (0, 0) until assigned, so any offset computed from them
    ''' before the first assignment uses the origin. Being Private, they are reachable only from
    ''' within this class, across all its partial parts.
    ''' </summary>
    Private MouseCurrentPos As Point
    Private MouseNewPos As Point
    Private formPos As Point
    Private formNewPos As Point
    ''' <summary>
    ''' A nonzero argument asks Windows to stop keyboard and mouse input from reaching applications,
    ''' and zero restores it; the Integer return is nonzero on success. Every blocking call needs a
    ''' matching call with zero, or input stays blocked until the calling thread exits or the user
    ''' presses Ctrl+Alt+Del. Declare members are implicitly Shared, so this can be called as
    ''' jeua2.BlockInput without an instance.
    ''' </summary>
    Public Declare Function BlockInput Lib "user32" (ByVal fBlockIt As Integer) As Integer

End Class
