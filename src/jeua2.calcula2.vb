Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs from jeua2_Activated once the exercise window has closed on a right answer. Turn
    ''' compteurtriangle is odd for the first player (scorenom1) and even for the second (scorepc1),
    ''' as the exercise window counts it. The turn's points go to that player's total, the clock and
    ''' nom1 pass to the other player, and a new piece fills the stand slot the placed tile left, as
    ''' ALVATRA_Load deals. Turn 55 deals the last of the 61 pieces (myvalue62) and turn 60 empties
    ''' the stand: the game ends on fin_partie. stopprogramme = 1 (Quitter in the exercise window)
    ''' closes the board without results.
    ''' </summary>
    Public Sub calcula2()
        If stopprogramme = 1 Then
            Timer1.Enabled = False
            Timer3.Enabled = False
            Me.Close()
            Exit Sub
        End If

        If compteurtriangle Mod 2 = 1 Then
            nomscore2.Text = Val(nomscore2.Text) + scorenom1
            Timer1.Enabled = False
            Timer3.Enabled = True
            nom1.Text = pcscore.Text
        Else
            pcscore2.Text = Val(pcscore2.Text) + scorepc1
            Timer3.Enabled = False
            Timer1.Enabled = True
            nom1.Text = nom11.Text
        End If

        If compteurtriangle <= 55 Then
            remplirsocle(Panel1)
        ElseIf compteurtriangle = 60 Then
            Timer1.Enabled = False
            Timer3.Enabled = False
            resultats({nomscore.Text, pcscore.Text}, {nomscore2.Text, pcscore2.Text}, {timern1.Text, timern3.Text})
            ' Closing the board returns from REGLAGES' ShowDialog; the results stay on screen until
            ' fin_partie's button brings back the settings.
            Me.Close()
            p.Show()
        End If
    End Sub
End Class
