Partial Public Class entreeseul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AutoScale is off here, so the 400 by 168 size ignores the system font.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub entreeseul_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
