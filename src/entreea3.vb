Partial Public Class entreea3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The client area is 400 by 294, and the picture is looked up by this class's name.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
