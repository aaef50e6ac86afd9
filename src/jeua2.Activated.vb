' Each activation repaints the form and, only when active equals 1, runs calcula2 once.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub jeua2_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Refresh()

        If active = 1 Then
            ' The flag is cleared before the call, so later activations skip calcula2 until active
            ' is set to 1 again.
            active = 0
            calcula2()
        End If

        Module2.jv.Hide()
    End Sub
End Class
