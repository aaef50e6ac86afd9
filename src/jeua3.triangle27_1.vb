' Handles the release of the triangle picture triangle27_1 on Panel1. It tries to snap the piece
' against a piece already placed there, and checks that every side it touches carries an accepted
' colour code. It then opens a calculseul form with one arithmetic exercise for each touching
' side. Three placement modes are tried in order: 30 to the right of a placed piece, 30 to its
' left, then 53 above it, and each later mode runs only if no earlier one anchored the piece.
' Pieces are found by rebuilding names such as triangle12_4 and matching them in Panel1.Controls,
' and Enabled = False marks a piece as placed. Lookups pass through shared fields: couleur1 is set
' before couleur_triangle() and couleur is read after it, and chiffre is set before chiffrage()
' and chiffred, chiffreg or chiffreh is read after it.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle27_1. Only button 2 returns early, so any other
    ''' button value goes on into the placement search below.
    ''' </summary>
    Private Sub triangle27_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_1.MouseUpEvent

        ' A right click hides this piece and shows triangle27_2 in its place at the front. The
        ' placement logic below does not run on this release.
        If e.button = 2 Then
            triangle27_1.Visible = False
            triangle27_2.Visible = True
            triangle27_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. Other button values that are not 2 still run the
        ' placement logic but leave that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These anchor flags are shared fields that keep their values between releases, so all
        ' nine are cleared before any search. trg1, trg2 and trg3 record which mode anchored the
        ' piece, and the trd and trh flags of that mode record whether a second or third side was
        ' matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's three sides, named g, d and b. Each is later paired with
        ' the number on the touching side of a neighbour, for example chiffre1g with the d number
        ' of the piece it sits to the right of.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 7

        ' Mode 1 checks whether the piece was released just to the right of a placed piece. Only
        ' names whose second number is even (2, 4 or 6) are candidates, for every first number
        ' from 1 to 61.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give triangle12_4. The For Each below works as a
                ' lookup of that name, and it walks every control on Panel1 for each of the 183
                ' names.
                triangle = "triangle" & a & "_" & b
colonne1:
                For Each ctrl In Panel1.Controls

                    ' A candidate must be placed (Enabled = False) and have its Top more than one
                    ' triangle1_1 height above socle1.Top. Pieces at or below that level never act
                    ' as an anchor.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the eight letters of "triangle" and keeps the
                        ' rest, so triangle12_4 gives coul12_4d. The trailing letter picks which
                        ' side of that piece is looked up.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' Accepts a release within 10 units each way of the spot 30 to the right
                        ' of the candidate. For example, a candidate at Left 100, Top 200 accepts
                        ' the piece at Left 120 to 140 and Top 190 to 210.
                        If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left + 30) <= 10 And triangle27_1.Left - (ctrl.Left + 30) >= -10 Then
                            ' Codes 2 and 4 are the accepted values for the candidate's d side.
                            ' Any other code rejects the drop at once, and no further candidates
                            ' are tried.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' The same name string is passed to chiffrage(), and the d result
                                ' is read from chiffred right after.
                                chiffrage()
                                ' chiffre2d is the number that faces this piece's chiffre1g in the
                                ' first exercise row.
                                chiffre2d = chiffred
                                ' Snapping to the exact offset is required, because the neighbour
                                ' tests below compare positions for equality with no tolerance.
                                triangle27_1.Top = ctrl.Top
                                triangle27_1.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as placed, the same test the scans
                                ' apply to every other piece. The scan does not stop here, so a
                                ' later candidate that is still in range re-snaps the piece and
                                ' replaces chiffre2d.
                                triangle27_1.Enabled = False

                                trg1 = 1

                            Else
                                ' On a rejected code the piece goes back to triangle27_2's
                                ' coordinates, and the handler leaves before any form is opened or
                                ' the counter is updated.
                                triangle27_1.Top = triangle27_2.Top
                                triangle27_1.Left = triangle27_2.Left
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' This is the second side in mode 1. A placed piece exactly 30 to the right of the snapped
        ' piece must show a g code of 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    ' Same name rebuild as the first scan, with c and d as the two numbers.
                    triangle2 = "triangle" & c & "_" & d
colonne2:
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Looks up the candidate's g side, so for example triangle7_2
                                ' gives coul7_2g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Only an exact match of Left + 30 and equal Top counts. A
                                ' neighbour that is off by one unit is ignored rather than
                                ' rejected.
                                If triangle27_1.Left + 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                    ' A neighbour with a wrong code undoes the whole drop. The
                                    ' piece is moved back and re-enabled so that it counts as
                                    ' unplaced again, and no form is opened.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's chiffre1d in the
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third side in mode 1. A placed piece exactly 53 below the snapped piece,
        ' with the same Left, must show an h code of 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
colonne3:
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 are the accepted values for an h side, just as
                                    ' 2 and 4 are for d and 3 and 4 are for g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired with this piece's chiffre1b in the
                                        ' third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check scans names whose second number is odd (1, 3 or 5). Any placed one
        ' that sits at exactly the same Top and Left cancels the drop, and the check runs whether
        ' or not mode 1 anchored.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle27_1 has an odd second number itself and is disabled once
                            ' snapped, so the name test keeps it from matching itself.
                            If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                ' Re-enabling the piece clears its placed mark before it is moved
                                ' back.
                                triangle27_1.Enabled = True
                                triangle27_1.Top = triangle27_2.Top
                                triangle27_1.Left = triangle27_2.Left
                                triangle27_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Mode 1 anchored, so a new calculseul window opens on each successful release. The window
        ' is shown first and its fields are filled afterwards.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the exercise, as the sign written in each branch shows: 1
            ' addition, 2 subtraction, 3 multiplication and 4 division. Any other value leaves row
            ' one unfilled.
            If operation = 1 Then

                ' Addition keeps a fixed order: the neighbour's number first, then this piece's
                ' number.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so chiffre2d = 3 and chiffre1g = 5
                ' give 5 - 3. On a tie the Else branch runs and chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. The draw only decides which factor is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so 4 and 7 give 7 : 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when the neighbour 30 to the right was matched. It pairs
            ' chiffre3g with chiffre1d under the same four ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 2 and chiffre1d = 4 put 4 first and 2 second.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, following the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = ":"
                End If
            End If
            ' A missing second side fills row two with "/" and disables its answer box, so only
            ' rows with a real pair can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' Row three is blanked in the same way when no lower neighbour was matched.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With neither extra side matched, the total box is also disabled, which leaves only
            ' the first row active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' pair of m labels. The labels of rows without a pair are not touched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 runs only when mode 1 found no anchor. The piece may sit 30 to the left of a
        ' placed piece whose g code is 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
colonne4:
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Here the candidate's g side is read, because it is that side that
                            ' faces this piece's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The target spot is ctrl.Left - 30, so a candidate at Left 100, Top
                            ' 200 accepts the piece at Left 60 to 80 and Top 190 to 210.
                            If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= -10 And triangle27_1.Left - (ctrl.Left - 30) <= 10 And triangle27_1.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre2g is paired with chiffre1d, this piece's side that
                                    ' faces the candidate.
                                    chiffre2g = chiffreg
                                    triangle27_1.Top = ctrl.Top
                                    ' Snapping to the exact spot lets the equality tests of the
                                    ' follow-up scans match.
                                    triangle27_1.Left = ctrl.Left - 30
                                    triangle27_1.Enabled = False

                                    trg2 = 1
                                    ' gauche is set only here and is never cleared by this
                                    ' handler, so it stays 1 after later releases.
                                    gauche = 1
                                Else
                                    ' A wrong code sends the piece back and ends the handler with
                                    ' no counter change.
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' This is the second side in mode 2. A placed piece exactly 30 further left, with a d
            ' code of 2 or 4, gives chiffre3d, which is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
colonne5:
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The test is exact: Left - 30 must equal the neighbour's Left
                                    ' and Top must be equal.
                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third side in mode 2 mirrors mode 1: a piece exactly 53 below with an h code of
            ' 1 or 4 fills the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
colonne6:
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as in mode 1 runs again after the mode 2 snap, and any placed
            ' odd-numbered piece at the identical spot cancels the drop.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
colonne7:
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode 2 report uses chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g
            ' in row two and chiffre4h with chiffre1b in row three.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again, so chiffre2g = 6 and chiffre1d = 4 give 6 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row that shows a multiplication draws its own random order, so two rows
                    ' in the same window can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"
                End If
                ' Row two is filled only when trd2 was set by the neighbour 30 further left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row three depends on trh2 from the scan 53 below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Unpaired rows are blanked and their answer boxes disabled, just as in mode 1.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both extra rows are empty.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The m labels follow the same rule as in mode 1, limited to rows that are in use.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 runs only when neither side mode anchored. The piece may sit 53 above a placed
        ' piece whose h code is 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
colonne8:
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Reads the candidate's h side, so for example triangle3_6 gives
                            ' coul3_6h.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()
                            ' Adding 53 makes this a test of the piece's Top within 10 of ctrl.Top
                            ' - 53. A candidate at Top 200, Left 100 accepts Top 137 to 157 and
                            ' Left 90 to 110.
                            If triangle27_1.Top - ctrl.Top + 53 <= 10 And triangle27_1.Top - ctrl.Top + 53 >= -10 And triangle27_1.Left - ctrl.Left <= 10 And triangle27_1.Left - ctrl.Left >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    ' chiffre2h is paired with this piece's chiffre1b in row one.
                                    chiffre2h = chiffreh

                                    ' Snaps the piece to exactly 53 above the candidate with the
                                    ' same Left, so the exact neighbour tests line up.
                                    triangle27_1.Top = ctrl.Top - 53
                                    triangle27_1.Left = ctrl.Left
                                    triangle27_1.Enabled = False
                                    ' trg3 both gates the follow-up scans of this mode and adds to
                                    ' the placement count at the end.
                                    trg3 = 1
                                Else
                                    ' A wrong code returns the piece and leaves the handler, just
                                    ' as in the other modes.
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' This is the second side in mode 3. A placed piece exactly 30 to the left with a d
            ' code of 2 or 4 gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
colonne9:
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This pass looks for a placed piece exactly 30 to the right with a g code of 3 or 4.
            ' On a match it fills chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
colonne10:
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Only the exact position Left + 30 with equal Top is tested.
                                    If triangle27_1.Left + 30 = ctrl3.Left And triangle27_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more after the mode 3 snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
colonne11:
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then
                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode 3 report pairs chiffre2h with chiffre1b in row one. Rows two and three
            ' follow trd3 and trh3 under the same ordering rules as the other modes.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 9 and chiffre1b = 7 give 9 - 7.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = ":"
                End If
                ' Row two uses chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row three uses chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Row two is blanked and its answer box disabled when trd3 is 0.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both trd3 and trh3 are 0.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Labels are filled only for the rows in use, just as in the two other reports.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts releases that anchored the piece and is shown in compteur. A
        ' drop rejected earlier never reaches this point, because each rejection ends with Exit
        ' Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No mode anchored the piece. It returns to triangle27_2's position with no form opened
        ' and no count added.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_1.Top = triangle27_2.Top
            triangle27_1.Left = triangle27_2.Left
        End If

    End Sub
End Class
