' Declares a Windows Forms window: a set of ActiveX transparent-picture controls named by two
' numbers, a panel, a group of labels and a timer, plus private point and flag state. The
' constructor builds the controls, and a Win32 declaration lets the class block user input.
' Because the class is Partial, every field here is shared by all parts of the same class.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each triangle field is declared WithEvents, so a handler in this class that names it in a
    ''' Handles clause is attached and detached automatically whenever the field is assigned. Every
    ''' name ends in a second number from 1 to 6, but the set has gaps: there is no triangle5_x,
    ''' group 4 stops at 4_2, group 7 has only 7_6, and 43 starts at 43_2. Code therefore cannot
    ''' loop over a full numeric range of names and expect a field for each.
    ''' </summary>
    Friend WithEvents triangle1_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle1_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle2_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle3_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle4_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle7_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle8_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle9_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle13_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle43_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle44_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle45_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle46_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle46_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle46_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle46_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle60_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_1 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_2 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_3 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_4 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle61_6 As AxTransPicture.AxTransPictureCtl
    ''' <summary>
    ''' These two are declared apart from triangle10_1 to triangle10_4, but together they complete
    ''' group 10 to six members.
    ''' </summary>
    Friend WithEvents triangle10_5 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents triangle10_6 As AxTransPicture.AxTransPictureCtl
    Friend WithEvents socle1 As System.Windows.Forms.Panel
    Friend WithEvents compteurtr1 As System.Windows.Forms.Label
    ''' <summary>
    ''' The labels are WithEvents like the picture controls, so Handles clauses naming them bind the
    ''' same way when they are assigned.
    ''' </summary>
    Friend WithEvents compteur As System.Windows.Forms.Label
    Friend WithEvents signe As System.Windows.Forms.Label
    Friend WithEvents nom1 As System.Windows.Forms.Label
    Friend WithEvents nom11 As System.Windows.Forms.Label
    Friend WithEvents nomscore As System.Windows.Forms.Label
    Friend WithEvents pcscore As System.Windows.Forms.Label
    Friend WithEvents pcscore2 As System.Windows.Forms.Label
    Friend WithEvents nomscore2 As System.Windows.Forms.Label
    Friend WithEvents scorenom As System.Windows.Forms.Label
    Friend WithEvents scorepc As System.Windows.Forms.Label
    Friend WithEvents decompte As System.Windows.Forms.Label
    Friend WithEvents cherche As System.Windows.Forms.Label
    Friend WithEvents valide As System.Windows.Forms.Label
    Friend WithEvents timern2 As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can update these labels
    ''' and picture controls directly, without marshalling calls across threads.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Point is a structure, so each of these four fields holds (0, 0) rather than Nothing until it
    ''' is assigned. Dim at class level makes them Private, so only code in this class can read or
    ''' change them.
    ''' </summary>
    Dim MouseCurrentPos As Point
    Dim MouseNewPos As Point
    Dim formPos As Point
    Dim formNewPos As Point
    ''' <summary>
    ''' Starts False, like any Boolean field that has not been assigned.
    ''' </summary>
    Dim _mouseDown As Boolean

    ''' <summary>
    ''' Every control field stays Nothing until InitializeComponent creates it and joins its
    ''' handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Win32 BlockInput in user32: a nonzero argument stops keyboard and mouse input from reaching
    ''' applications, and zero restores it. A zero return means the call failed. Integer matches the
    ''' 4-byte Win32 BOOL for both the argument and the result. Every call that blocks input needs a
    ''' matching call with zero, or the user loses input until the system releases it.
    ''' </summary>
    Declare Function BlockInput Lib "user32" (ByVal fBlockIt As Integer) As Integer
End Class
