' Handles the release of the draggable piece triangle58_1 and tries to snap it against a piece
' already placed in Panel1; on success it opens a calculseul form filled with arithmetic
' exercises. Three attempts run in a fixed order, and each later one runs only when no earlier one
' snapped: the piece to the right of a placed piece, to its left, or above it. After a snap, the
' code looks for more placed neighbours touching the piece and refuses the spot if it exactly
' covers an odd-suffixed placed piece. It then writes one form row for each touching pair of
' sides, using the digits in chiffre1g, chiffre1d and chiffre1b. Colour and digit lookups go
' through shared form fields: couleur1 is set before couleur_triangle and couleur is read after
' it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreh is read after it. A
' refused or unmatched drop puts triangle58_1 back at the position of triangle58_2.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle58_1. All exits before the form is built leave no
    ''' calculseul window open, because the forms are only created after the neighbour and overlap
    ''' scans have finished.
    ''' </summary>
    Private Sub triangle58_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_1.MouseUpEvent

        ' Button 2 is the right button. It swaps in the twin control triangle58_2 and brings it to
        ' the front, and the placement logic below does not run for this release.
        If e.button = 2 Then
            triangle58_1.Visible = False
            triangle58_2.Visible = True
            triangle58_2.BringToFront()
            Exit Sub

        End If



        ' Only button 1 clears _mouseDown. Any other button except 2 leaves _mouseDown unchanged
        ' but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' There is one form variable per attempt. At most one of them is ever instantiated in a
        ' call, because attempt 2 runs only if attempt 1 did not snap, and attempt 3 only if
        ' neither did.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' In each flag the digit is the attempt number. trgN means attempt N snapped the piece,
        ' trdN that a second side neighbour was found, and trhN that a neighbour below was found.
        ' They are zeroed on every release so a previous drop cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0




        ' These are the fixed side digits of triangle58_1: left 1, right 8, bottom 1. Each form
        ' row pairs one of them with the digit on the touching side of a neighbour.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 1


        'vérifie si le triangle déplacé est libre de place à gauche au centre ou à droite (jeu en ligne)

        For a = 1 To 61
            ' Only controls named triangle<1..61>_<2, 4 or 6> are considered as the piece to
            ' attach to. Every built name is compared against every control in Panel1.
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' In this handler Enabled = False is the state given to a snapped piece,
                        ' so only placed pieces qualify. A piece also counts only if its Top is
                        ' smaller than socle1.Top minus one triangle1_1 height. Pieces whose Top
                        ' is at or below that line are skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". The trailing d selects the
                            ' candidate's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' The colour is looked up for every qualifying candidate, before the
                            ' distance test, and only couleur is read back afterwards.
                            couleur_triangle()


                            ' The test is a window of plus or minus 10 px on each axis around the
                            ' point 30 px right of the candidate. For a candidate at Top 100, Left
                            ' 200 and a drop at Top 106, Left 236, both differences are 6, so the
                            ' piece matches.
                            If (triangle58_1.Top - ctrl.Top) <= 10 And (triangle58_1.Top - ctrl.Top) >= -10 And (triangle58_1.Left - (ctrl.Left + 30)) <= 10 And (triangle58_1.Left - (ctrl.Left + 30)) >= -10 Then


                                ' A right side with colour 1 to 4 accepts the attachment. Any
                                ' other value takes the Else branch, which abandons the whole drop
                                ' even though other candidates remain unchecked.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' The digit key is the same string as the colour key, so the
                                    ' colour and the digit always refer to the same side of the
                                    ' same piece.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    ' chiffred is copied at once, because later chiffrage calls
                                    ' reuse the shared output fields.
                                    chiffre2d = chiffred

                                    ' This snaps the piece to the exact grid spot. The neighbour
                                    ' scans that follow compare positions with exact equality, so
                                    ' without this alignment they would find nothing. In the
                                    ' example above the piece moves to Top 100, Left 230.
                                    triangle58_1.Top = ctrl.Top
                                    triangle58_1.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. The loops keep
                                    ' running over the remaining names, and later candidates are
                                    ' tested against the snapped position.
                                    triangle58_1.Enabled = False

                                    'déclaration :il y a un triangle à droite


                                    trg1 = 1

                                Else ' couleur = blanc

                                    'remise à neutre

                                    triangle58_1.Top = triangle58_2.Top
                                    ' The spot held by triangle58_2, the twin a right click shows,
                                    ' is the neutral position every refused drop returns to.
                                    triangle58_1.Left = triangle58_2.Left

                                    'impose d'avoir un triangle de disponible

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next


        'vérifie s'il y a un libre à gauche

        If trg1 = 1 Then

            ' This looks for a placed even-suffixed piece exactly 30 px to the right at the same
            ' Top, and reads that piece's left side.
            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' The trailing g selects the neighbour's left side, the one that
                                ' touches the right side of triangle58_1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' Exact equality works only because of the snap. A piece snapped
                                ' to Left 230, Top 100 needs a neighbour at exactly Left 260, Top
                                ' 100.
                                If ((triangle58_1.Left + 30) = ctrl2.Left And triangle58_1.Top = ctrl2.Top) Then

                                    ' A left side accepts only colours 3 or 4, a narrower set than
                                    ' the 1 to 4 accepted on right sides.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' The neighbour's left digit feeds row 2 of calcul1, where
                                        ' it is paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        'déclaration :il y a un triangle à droite

                                        trd1 = 1

                                    Else ' couleur = haut bleu

                                        'remise à neutre

                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left

                                        ' Re-enabling undoes the Enabled = False set by the snap,
                                        ' so the piece can be dragged again from the neutral spot.
                                        triangle58_1.Enabled = True

                                        'impose d'avoir un triangle de disponible

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


        End If


        'vérifie s'il y a un libre au centre

        If trg1 = 1 Then

            ' This looks for a placed piece exactly 53 px lower with the same Left, and reads its
            ' top side (key ending in h).
            For f = 1 To 61
                For g = 2 To 6 Step 2


                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()


                                ' For example, a piece snapped at Top 100, Left 230 needs a
                                ' neighbour at Top 153, Left 230.
                                If ((triangle58_1.Top + 53) = ctrl3.Top And triangle58_1.Left = ctrl3.Left) Then

                                    ' A top side accepts contact only for colours 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h feeds row 3 of the form, where it is paired
                                        ' with the bottom digit chiffre1b.
                                        chiffre4h = chiffreh


                                        'declaration :il y a un triangle en haut

                                        trh1 = 1

                                    Else ' couleur = bas  bleu

                                        'remise à neutre

                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left

                                        triangle58_1.Enabled = True

                                        'impose d'avoir un triangle de disponible

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        'sinon un libre à droite.....

        For h = 1 To 61
            ' The overlap check looks only at odd suffixes 1, 3 and 5, names the neighbour scans
            ' never build. triangle58_1 has suffix 1 and is disabled at its own spot after a snap,
            ' which is why its own name is excluded below.
            For i = 1 To 5 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' If a placed piece has exactly the same Top and Left, the spot is
                            ' already occupied and the drop is refused. This also runs when
                            ' nothing snapped, comparing against the raw drop position.
                            If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then

                                triangle58_1.Enabled = True


                                'remise à neutre

                                triangle58_1.Top = triangle58_2.Top
                                triangle58_1.Left = triangle58_2.Left

                                triangle58_1.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next


        ' Attempt 1 succeeded, so one form is built. Show is called before the fields are filled,
        ' so the values are written into a form that is already visible.
        If trg1 = 1 Then

            calcul1 = New calculseul


            calcul1.Show()

            ' operation picks the exercise type, as the signs written show: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value writes nothing into row
            ' 1.
            If operation = 1 Then

                ' Row 1 pairs the right digit of the piece attached to (chiffre2d) with the left
                ' digit of triangle58_1 (chiffre1g).
                calcul1.chiffre1.Text = chiffre2d

                calcul1.chiffre2.Text = chiffre1g

                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The larger number goes first so the difference is never negative. For example,
                ' chiffre2d 5 and chiffre1g 1 give "5 - 1". On a tie the Else branch puts
                ' chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For example, Rnd 0.7 gives 2.4, which becomes 2 and puts the piece's own
                ' digit first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' As with subtraction, the larger number is written first, so the first operand is
                ' never smaller than the second. Nothing here makes the quotient a whole number.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = ":"

            End If


            ' Row 2 exists only if a right neighbour was found. It pairs that neighbour's left
            ' digit chiffre3g with the right digit chiffre1d, which is 8.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g

                    calcul1.chiffre4.Text = chiffre1d

                    calcul1.signe2.Text = "+"


                ElseIf operation = 2 Then


                    ' The ordering follows the same rule as row 1. For example, chiffre3g 3
                    ' against 8 gives "8 - 3".
                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g

                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d

                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul1.chiffre3.Text = chiffre3g

                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d

                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g

                        calcul1.chiffre4.Text = chiffre1d

                    Else

                        calcul1.chiffre3.Text = chiffre1d

                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the top digit of the piece below (chiffre4h) with the bottom digit
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4h

                    calcul1.chiffre6.Text = chiffre1b

                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h

                        calcul1.chiffre6.Text = chiffre1b

                    Else

                        calcul1.chiffre5.Text = chiffre1b

                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul1.chiffre5.Text = chiffre4h

                        calcul1.chiffre6.Text = chiffre1b

                    Else

                        calcul1.chiffre5.Text = chiffre1b

                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h

                        calcul1.chiffre6.Text = chiffre1b

                    Else

                        calcul1.chiffre5.Text = chiffre1b

                        calcul1.chiffre6.Text = chiffre4h

                    End If

                    calcul1.signe3.Text = ":"

                End If

            End If

            ' With no second neighbour, row 2 is filled with slashes and its answer box is
            ' disabled so nothing can be entered there.
            If trd1 = 0 Then

                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False


            End If


            ' The same blanking is applied to row 3 when no piece was found below.
            If trh1 = 0 Then

                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If


            ' total is disabled only when both extra rows are missing. With one or two filled
            ' extra rows it stays usable.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"
                calcul1.total.Enabled = False


            End If


            ' When chiffremultiple is 1, each operand label on a filled row gets the prefix
            ' nombrechiffre & " x"; for example, nombrechiffre 3 gives "3 x". Blanked rows are
            ' left unlabelled.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then


                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"


                End If

            End If

        End If


        ' Attempt 2 mirrors attempt 1, with the placed piece on the right of triangle58_1. It runs
        ' only when attempt 1 found no piece to attach to.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The trailing g reads the candidate's left side, which faces the
                                ' right side of triangle58_1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' The window is centred 30 px left of the candidate. For a
                                ' candidate at Left 200 the target is 170, so a drop at Left 175
                                ' and the same Top matches.
                                If (triangle58_1.Top - ctrl.Top) <= 10 And (triangle58_1.Top - ctrl.Top) >= -10 And (triangle58_1.Left - (ctrl.Left - 30)) <= 10 And (triangle58_1.Left - (ctrl.Left - 30)) >= -10 Then


                                    ' As in the right-neighbour scan of attempt 1, a left side
                                    ' accepts only colours 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' The candidate's left digit is kept for row 1 of calcul2,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle58_1.Top = ctrl.Top
                                        ' The piece snaps to exactly 30 px left of the candidate,
                                        ' so the exact-equality scans that follow can find further
                                        ' neighbours.
                                        triangle58_1.Left = ctrl.Left - 30

                                        triangle58_1.Enabled = False

                                        'déclaration :il y a un triangle à gauche


                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else ' couleur = blanc

                                        'remise à neutre

                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left

                                        'impose d'avoir un triangle de disponible

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            'vérifie s'il y a un libre à gauche

            If trg2 = 1 Then

                ' This looks for a placed piece exactly 30 px to the left at the same Top. Its
                ' right side (key ending in d) faces the left side of triangle58_1.
                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If ((triangle58_1.Left - 30) = ctrl2.Left And triangle58_1.Top = ctrl2.Top) Then

                                        ' A right side accepts colours 1 to 4, as in attempt 1.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' chiffre3d feeds row 2 of calcul2, paired with the
                                            ' left digit chiffre1g.
                                            chiffre3d = chiffred

                                            'déclaration :il y a un triangle à droite

                                            trd2 = 1

                                        Else ' couleur = blanc

                                            'remise à neutre

                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left

                                            triangle58_1.Enabled = True

                                            'impose d'avoir un triangle de disponible

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            'vérifie s'il y a un libre au centre

            If trg2 = 1 Then

                ' This is the same below-neighbour test as in attempt 1: exactly 53 px lower, same
                ' Left, colours 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()


                                    If ((triangle58_1.Top + 53) = ctrl3.Top And triangle58_1.Left = ctrl3.Left) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh


                                            'declaration :il y a un triangle en haut

                                            trh2 = 1

                                        Else ' couleur = bas  bleu

                                            'remise à neutre

                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left

                                            triangle58_1.Enabled = True

                                            'impose d'avoir un triangle de disponible

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            'sinon un libre à droite.....

            For h = 1 To 61
                ' This is the same overlap check on odd-suffixed pieces as after attempt 1.
                ' triangle58_1 is again excluded by name.
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then

                                    triangle58_1.Enabled = True


                                    'remise à neutre

                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left

                                    triangle58_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Attempt 2 succeeded. Its form is built and filled in the same way as calcul1, with
            ' the side pairs mirrored.
            If trg2 = 1 Then

                calcul2 = New calculseul


                calcul2.Show()

                If operation = 1 Then

                    ' Row 1 pairs the candidate's left digit chiffre2g with the right digit
                    ' chiffre1d of triangle58_1.
                    calcul2.chiffre1.Text = chiffre2g

                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g

                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d

                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g

                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d

                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g

                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d

                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        ' Row 2 pairs the left neighbour's right digit chiffre3d with the left
                        ' digit chiffre1g of triangle58_1.
                        calcul2.chiffre3.Text = chiffre3d

                        calcul2.chiffre4.Text = chiffre1g

                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d

                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g

                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul2.chiffre3.Text = chiffre3d

                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g

                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d

                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g

                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = ":"

                    End If

                End If


                If trh2 = 1 Then

                    If operation = 1 Then

                        ' Row 3 is built exactly as in calcul1, from chiffre4h and chiffre1b.
                        calcul2.chiffre5.Text = chiffre4h

                        calcul2.chiffre6.Text = chiffre1b

                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h

                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b

                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul2.chiffre5.Text = chiffre4h

                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b

                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h

                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b

                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = ":"

                    End If

                End If

                ' With no side neighbour, row 2 is blanked with slashes and its answer box is
                ' disabled.
                If trd2 = 0 Then

                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False


                End If


                If trh2 = 0 Then

                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If


                ' total stays enabled when at least one extra row is filled.
                If trd2 = 0 And trh2 = 0 Then

                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False


                End If


                ' Prefixes are added only to rows that actually hold numbers.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then


                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"


                    End If


                End If

            End If

        End If


        ' Attempt 3 runs only when neither side attachment snapped, and places triangle58_1 on top
        ' of a placed piece.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The trailing h reads the candidate's top side, the one that
                                ' touches the bottom of triangle58_1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()


                                ' A value of (Top - ctrl.Top) + 53 near zero means the piece sits
                                ' about 53 px above the candidate. For a candidate at Top 200,
                                ' Left 50 and a drop at Top 150, Left 55, the checks give 3 and 5,
                                ' so the piece matches and snaps to Top 147, Left 50.
                                If ((triangle58_1.Top - ctrl.Top) + 53) <= 10 And ((triangle58_1.Top - ctrl.Top) + 53) >= -10 And (triangle58_1.Left - ctrl.Left) <= 10 And (triangle58_1.Left - ctrl.Left) >= -10 Then


                                    ' A top side accepts contact only for colours 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre2h feeds row 1 of calcul3, paired with the bottom
                                        ' digit chiffre1b.
                                        chiffre2h = chiffreh

                                        ' The snap puts the piece exactly 53 px above the
                                        ' candidate, with the same Left.
                                        triangle58_1.Top = ctrl.Top - 53
                                        triangle58_1.Left = ctrl.Left

                                        triangle58_1.Enabled = False

                                        'déclaration :il y a un triangle au centre


                                        trg3 = 1

                                    Else ' couleur = blanc

                                        'remise à neutre

                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left

                                        'impose d'avoir un triangle de disponible

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            'vérifie s'il y a un libre à gauche

            If trg3 = 1 Then

                ' This looks for a left neighbour exactly 30 px away, read on its right side. A
                ' match raises trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If ((triangle58_1.Left - 30) = ctrl2.Left And triangle58_1.Top = ctrl2.Top) Then

                                        ' Colours 1 to 4 are accepted, as for every right side in
                                        ' this handler.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            'déclaration :il y a un triangle à droite

                                            trd3 = 1

                                        Else ' couleur = blanc

                                            'remise à neutre

                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left

                                            triangle58_1.Enabled = True

                                            'impose d'avoir un triangle de disponible

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            'vérifie s'il y a un libre au centre

            If trg3 = 1 Then

                ' This scan tests the piece exactly 30 px to the right and reads its left side
                ' (key ending in g), accepting colours 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()


                                    If ((triangle58_1.Left + 30) = ctrl3.Left And triangle58_1.Top = ctrl3.Top) Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            ' A match here stores its digit in chiffre3g and
                                            ' raises trd3, the same flag the left-neighbour scan
                                            ' sets.
                                            chiffre3g = chiffreg

                                            'déclaration :il y a un triangle à droite

                                            trd3 = 1

                                        Else ' couleur = blanc

                                            'remise à neutre

                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left

                                            triangle58_1.Enabled = True

                                            'impose d'avoir un triangle de disponible

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            'sinon un libre à droite.....

            For h = 1 To 61
                ' This is the same occupied-spot check as in the other attempts, run on the
                ' position snapped above the candidate.
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then

                                    triangle58_1.Enabled = True


                                    'remise à neutre

                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left

                                    triangle58_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Attempt 3 succeeded, so its form is built. Only rows 1 and 2 can be filled from the
            ' values gathered in this branch.
            If trg3 = 1 Then

                calcul3 = New calculseul


                calcul3.Show()

                If operation = 1 Then

                    ' Row 1 pairs the candidate's top digit chiffre2h with the bottom digit
                    ' chiffre1b.
                    calcul3.chiffre1.Text = chiffre2h

                    calcul3.chiffre2.Text = chiffre1b

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h

                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b

                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul3.chiffre1.Text = chiffre2h

                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b

                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h

                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b

                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        ' When trd3 is set, row 2 is built from chiffre3d and the left digit
                        ' chiffre1g.
                        calcul3.chiffre3.Text = chiffre3d

                        calcul3.chiffre4.Text = chiffre1g

                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d

                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g

                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul3.chiffre3.Text = chiffre3d

                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g

                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d

                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g

                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h

                        calcul3.chiffre6.Text = chiffre1b

                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h

                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b

                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul3.chiffre5.Text = chiffre4h

                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b

                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h

                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b

                            calcul3.chiffre6.Text = chiffre4h

                        End If

                        calcul3.signe3.Text = ":"

                    End If

                End If

                If trd3 = 0 Then

                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False


                End If


                ' No scan in this branch sets trh3, so it keeps the 0 set at the top of the
                ' handler. Row 3 of calcul3 is therefore always slashed and disabled.
                If trh3 = 0 Then

                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False

                End If


                ' Because trh3 is 0 here, total is disabled exactly when no side neighbour was
                ' found.
                If trd3 = 0 And trh3 = 0 Then

                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False


                End If


                ' Only rows 1 and 2 can receive prefixes here, since row 3 is never filled in this
                ' branch.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then


                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"


                    End If


                End If


            End If

        End If

        ' At most one of the three flags can be 1, so each release adds at most one to the counter
        ' of successful placements shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Nothing snapped, so the piece returns to the neutral spot. Its Enabled state is left as
        ' it is, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            'remise à neutre

            triangle58_1.Top = triangle58_2.Top
            triangle58_1.Left = triangle58_2.Left

        End If


    End Sub

End Class
