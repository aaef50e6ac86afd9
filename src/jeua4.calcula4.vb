Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs from jeua4_Activated once the exercise window has closed on a right answer. Turns 1, 5,
    ''' 9... are the first player's (score1), 2, 6... the second's (score2), 3, 7... the third's
    ''' (score3) and 4, 8... the fourth's (score4), as the exercise window counts them. The turn's
    ''' points go to that player's total, the clock and nom1 pass to the next player, and a new piece
    ''' fills the stand slot the placed tile left, as jeua4_Load deals. Turn 55 deals the last of the
    ''' 61 pieces (myvalue62) and turn 60 empties the stand: the game ends on fin_partie.
    ''' stopprogramme = 1 (Quitter in the exercise window) closes the board without results.
    ''' </summary>
    Public Sub calcula4()
        If stopprogramme = 1 Then
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Me.Close()
            Exit Sub
        End If

        If compteurtriangle Mod 4 = 1 Then
            scoreI.Text = Val(scoreI.Text) + score1
            Timer1.Enabled = False
            Timer2.Enabled = True
            nom1.Text = nomII.Text
        ElseIf compteurtriangle Mod 4 = 2 Then
            scoreII.Text = Val(scoreII.Text) + score2
            Timer2.Enabled = False
            Timer3.Enabled = True
            nom1.Text = nomIII.Text
        ElseIf compteurtriangle Mod 4 = 3 Then
            scoreIII.Text = Val(scoreIII.Text) + score3
            Timer3.Enabled = False
            Timer4.Enabled = True
            nom1.Text = nomIIII.Text
        Else
            scoreIIII.Text = Val(scoreIIII.Text) + score4
            Timer4.Enabled = False
            Timer1.Enabled = True
            nom1.Text = nomI.Text
        End If

        If compteurtriangle <= 55 Then
            remplirsocle(Panel1)
        ElseIf compteurtriangle = 60 Then
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            resultats({nomscoreI.Text, nomscoreII.Text, nomscoreIII.Text, nomscoreIIII.Text}, {scoreI.Text, scoreII.Text, scoreIII.Text, scoreIIII.Text}, {timern1.Text, timern2.Text, timern3.Text, timern4.Text})
            ' Closing the board returns from REGLAGES' ShowDialog; the results stay on screen until
            ' fin_partie's button brings back the settings.
            Me.Close()
            p.Show()
        End If
    End Sub
End Class
