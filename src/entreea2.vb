Partial Public Class entreea2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The background picture is looked up by this class's full name, so renaming the class breaks
    ''' it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

End Class
