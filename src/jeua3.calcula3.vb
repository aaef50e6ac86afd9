Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs from seul_Activated once the exercise window has closed on a right answer. Turns 1, 4,
    ''' 7... are the first player's (score1), 2, 5, 8... the second's (score2) and 3, 6, 9... the
    ''' third's (score3), as the exercise window counts them. The turn's points go to that player's
    ''' total, the clock and nom1 pass to the next player, and a new piece fills the stand slot the
    ''' placed tile left, as jeua3_Load deals. Turn 55 deals the last of the 61 pieces (myvalue62)
    ''' and turn 60 empties the stand: the game ends on fin_partie. stopprogramme = 1 (Quitter in
    ''' the exercise window) closes the board without results.
    ''' </summary>
    Public Sub calcula3()
        Dim place, tire, rangee As Integer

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
            ' The free slot is the one where no tile is both shown and movable: the placed tile is
            ' now disabled, and the other variants of its piece stay hidden on the slot. The slots
            ' are read from where Load laid the tiles, in the row of the shown stand tiles, since
            ' the form may be resized (maximized) after Load; a slot's tiles may lie a pixel apart
            ' where scaling makes them 1 px wider or narrower.
            For Each ctrl In Panel1.Controls
                If ctrl.Name Like "triangle*" And ctrl.Visible And ctrl.Enabled Then rangee = ctrl.Top
            Next
            libre = 0
            For Each ctrl In Panel1.Controls
                If libre = 0 And ctrl.Name Like "triangle*" And ctrl.Enabled And ctrl.Top = rangee Then
                    place = ctrl.Left
                    libre = 1
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Visible And ctrl2.Enabled And ctrl2.Top = rangee And Math.Abs(ctrl2.Left - place) <= 1 Then libre = 0
                    Next
                End If
            Next

            ' Turn n draws myvalue(n + 7), redrawn until it differs from the compteurtriangle + 5
            ' numbers drawn before it in this game (myvalue, then myvalue3 onwards).
            Dim tires() As Integer = {
                myvalue, myvalue3, myvalue4, myvalue5, myvalue6, myvalue7, myvalue8, myvalue9, myvalue10,
                myvalue11, myvalue12, myvalue13, myvalue14, myvalue15, myvalue16, myvalue17, myvalue18,
                myvalue19, myvalue20, myvalue21, myvalue22, myvalue23, myvalue24, myvalue25, myvalue26,
                myvalue27, myvalue28, myvalue29, myvalue30, myvalue31, myvalue32, myvalue33, myvalue34,
                myvalue35, myvalue36, myvalue37, myvalue38, myvalue39, myvalue40, myvalue41, myvalue42,
                myvalue43, myvalue44, myvalue45, myvalue46, myvalue47, myvalue48, myvalue49, myvalue50,
                myvalue51, myvalue52, myvalue53, myvalue54, myvalue55, myvalue56, myvalue57, myvalue58,
                myvalue59, myvalue60, myvalue61}
            Randomize()
            tire = Int((61 * Rnd()) + 1)
            Do While Array.IndexOf(tires, tire, 0, compteurtriangle + 5) >= 0
                tire = Int((61 * Rnd()) + 1)
            Loop
            Select Case compteurtriangle
                Case 1 : myvalue8 = tire
                Case 2 : myvalue9 = tire
                Case 3 : myvalue10 = tire
                Case 4 : myvalue11 = tire
                Case 5 : myvalue12 = tire
                Case 6 : myvalue13 = tire
                Case 7 : myvalue14 = tire
                Case 8 : myvalue15 = tire
                Case 9 : myvalue16 = tire
                Case 10 : myvalue17 = tire
                Case 11 : myvalue18 = tire
                Case 12 : myvalue19 = tire
                Case 13 : myvalue20 = tire
                Case 14 : myvalue21 = tire
                Case 15 : myvalue22 = tire
                Case 16 : myvalue23 = tire
                Case 17 : myvalue24 = tire
                Case 18 : myvalue25 = tire
                Case 19 : myvalue26 = tire
                Case 20 : myvalue27 = tire
                Case 21 : myvalue28 = tire
                Case 22 : myvalue29 = tire
                Case 23 : myvalue30 = tire
                Case 24 : myvalue31 = tire
                Case 25 : myvalue32 = tire
                Case 26 : myvalue33 = tire
                Case 27 : myvalue34 = tire
                Case 28 : myvalue35 = tire
                Case 29 : myvalue36 = tire
                Case 30 : myvalue37 = tire
                Case 31 : myvalue38 = tire
                Case 32 : myvalue39 = tire
                Case 33 : myvalue40 = tire
                Case 34 : myvalue41 = tire
                Case 35 : myvalue42 = tire
                Case 36 : myvalue43 = tire
                Case 37 : myvalue44 = tire
                Case 38 : myvalue45 = tire
                Case 39 : myvalue46 = tire
                Case 40 : myvalue47 = tire
                Case 41 : myvalue48 = tire
                Case 42 : myvalue49 = tire
                Case 43 : myvalue50 = tire
                Case 44 : myvalue51 = tire
                Case 45 : myvalue52 = tire
                Case 46 : myvalue53 = tire
                Case 47 : myvalue54 = tire
                Case 48 : myvalue55 = tire
                Case 49 : myvalue56 = tire
                Case 50 : myvalue57 = tire
                Case 51 : myvalue58 = tire
                Case 52 : myvalue59 = tire
                Case 53 : myvalue60 = tire
                Case 54 : myvalue61 = tire
                Case 55 : myvalue62 = tire
            End Select

            ' As in Load, the six variants go onto the slot and only _1 is shown, in front.
            For i = 1 To 6
                concat = "triangle" & tire & "_" & i
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = concat Then
                        ctrl.Top = rangee
                        ctrl.Left = place
                        If i = 1 Then
                            ctrl.Visible = True
                            ctrl.BringToFront()
                        End If
                    End If
                Next
            Next
        ElseIf compteurtriangle = 60 Then
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            ' p is the shared fin_partie; the row of the fourth player stays empty.
            p.nom.Text = nomscoreI.Text
            p.nom2.Text = nomscoreII.Text
            p.nom3.Text = nomscoreIII.Text
            p.nom4.Text = ""
            p.point.Text = scoreI.Text
            p.point2.Text = scoreII.Text
            p.point3.Text = scoreIII.Text
            p.point4.Text = ""
            p.temps1.Text = timern1.Text
            p.temps2.Text = timern2.Text
            p.temps3.Text = timern3.Text
            p.temps4.Text = ""
            ' Closing the board returns from REGLAGES' ShowDialog; the results stay on screen until
            ' fin_partie's button brings back the settings.
            Me.Close()
            p.Show()
        End If
    End Sub
End Class
