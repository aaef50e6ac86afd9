''' <summary>
''' Form class whose Load handler is empty, so loading it runs no extra steps.
''' </summary>
Public Class sortieseul

    Private Sub sortieseul_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
