''' <summary>
''' End-of-game screen: on load it sets its labels for the language in langue (1 to 4), confines the
''' pointer to its client area and, for choixdumode 1 to 4, loads a background image. Button2
''' releases the pointer, resets chiffremultiple and four matching timer sets, hides this form and
''' opens a new REGLAGES form.
''' </summary>
Public Class fin_partie

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        chiffremultiple = 0
        ' An empty Rectangle clears the clip set in Load, so the pointer can leave this form
        ' again.
        Cursor.Clip = New Rectangle()
        Cursor.Show()
        valtimer = 0
        timerminute = 0
        heure = "0"
        ' With valtimer just set to 0, each sec string becomes "00".
        sec = "0" & valtimer.ToString
        valtimer2 = 0
        timerminute2 = 0
        heure2 = "0"
        sec2 = "0" & valtimer2.ToString
        valtimer3 = 0
        timerminute3 = 0
        heure3 = "0"
        sec3 = "0" & valtimer3.ToString
        valtimer4 = 0
        timerminute4 = 0
        heure4 = "0"
        sec4 = "0" & valtimer4.ToString
        Me.Hide()
        Dim A As REGLAGES
        A = New REGLAGES
        A.Show()
    End Sub

    Private Sub fin_partie_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any other langue value keeps the labels' designer text.
        If langue = 1 Then
            Label1.Text = "Ergebnisse des Teiles"
            Label3.Text = "Zeit Berechnungen"
            Label2.Text = "Dies ist eine limitierte Testversion !!!"
        ElseIf langue = 2 Then
            Label1.Text = "Results of the part"
            Label3.Text = "time calculations"
            Label2.Text = "This is a limited trial version !!!"
        ElseIf langue = 3 Then
            Label1.Text = "Résultats de la partie"
            Label3.Text = "temps calculs"
            Label2.Text = "Ceci est une version d'évaluation limitée !!!"
        ElseIf langue = 4 Then
            Label1.Text = "Risultati della parte"
            Label3.Text = "tempo calcoli"
            Label2.Text = "Si tratta di una versione di prova limitata !!!"
        End If
     
        ' Cursor.Clip takes screen coordinates, hence the conversion from the client rectangle.
        Cursor.Clip = Me.RectangleToScreen(Me.ClientRectangle)
        ' All four branches load the same file, and FromFile throws if it is absent from the
        ' working directory.
        If choixdumode = 1 Then
            Me.BackgroundImage = System.Drawing.Bitmap.FromFile("bonhommebleurougevertjaune2.gif")
        ElseIf choixdumode = 2 Then
            Me.BackgroundImage = System.Drawing.Bitmap.FromFile("bonhommebleurougevertjaune2.gif")
        ElseIf choixdumode = 3 Then
            Me.BackgroundImage = System.Drawing.Bitmap.FromFile("bonhommebleurougevertjaune2.gif")
        ElseIf choixdumode = 4 Then
            Me.BackgroundImage = System.Drawing.Bitmap.FromFile("bonhommebleurougevertjaune2.gif")
        End If

    End Sub

    Private Sub temps3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles temps3.Click

    End Sub
End Class
