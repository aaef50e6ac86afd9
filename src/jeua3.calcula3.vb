Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs from jeua3_Activated once the exercise window has closed on a right answer. Turns 1, 4,
    ''' 7... are the first player's (score1), 2, 5, 8... the second's (score2) and 3, 6, 9... the
    ''' third's (score3), as the exercise window counts them. The turn's points go to that player's
    ''' total, the clock and nom1 pass to the next player, and a new piece fills the stand slot the
    ''' placed tile left, as jeua3_Load deals. Turn 55 deals the last of the 61 pieces (myvalue62)
    ''' and turn 60 empties the stand: the game ends on fin_partie. stopprogramme = 1 (Quitter in
    ''' the exercise window) closes the board without results.
    ''' </summary>
    Public Sub calcula3()
        If stopprogramme = 1 Then
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Me.Close()
            Exit Sub
        End If

        If compteurtriangle Mod 3 = 1 Then
            scoreI.Text = Val(scoreI.Text) + score1
            Timer1.Enabled = False
            Timer2.Enabled = True
            nom1.Text = nomII.Text
        ElseIf compteurtriangle Mod 3 = 2 Then
            scoreII.Text = Val(scoreII.Text) + score2
            Timer2.Enabled = False
            Timer3.Enabled = True
            nom1.Text = nomIII.Text
        Else
            scoreIII.Text = Val(scoreIII.Text) + score3
            Timer3.Enabled = False
            Timer1.Enabled = True
            nom1.Text = nomI.Text
        End If

        If compteurtriangle <= 55 Then
            remplirsocle(Panel1)
        ElseIf compteurtriangle = 60 Then
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            resultats({nomscoreI.Text, nomscoreII.Text, nomscoreIII.Text}, {scoreI.Text, scoreII.Text, scoreIII.Text}, {timern1.Text, timern2.Text, timern3.Text})
            ' Closing the board returns from REGLAGES' ShowDialog; the results stay on screen until
            ' fin_partie's button brings back the settings.
            Me.Close()
            p.Show()
        End If
    End Sub
End Class
