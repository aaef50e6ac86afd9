' Handles the mouse release of the draggable piece triangle55_2 on Panel1. A right click swaps it
' for triangle55_3; any other release tries to attach it to a piece already on the board, and a
' disabled control counts as a placed piece. Three placements are tried in turn: 30 pixels to the
' right of a placed piece, 30 pixels to its left, then 53 pixels below it, and each later one runs
' only when the earlier ones did not snap. After a snap, the pieces touching its other sides are
' checked at exact offsets. For each side, couleur1 or chiffre is set before couleur_triangle or
' chiffrage is called, and couleur or chiffreg/chiffred/chiffreb is read afterwards; a refused
' couleur code sends the piece back to triangle55_1's position. A kept placement opens a new
' calculseul form with one operation row per touching side, chosen by the shared operation value,
' and raises the placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' There are two ways out. An early Exit Sub rejects the drop and skips both the form and the
    ''' counter, while reaching the end means the piece either snapped or went back to triangle55_1.
    ''' The three placement branches write the same tr flags and chiffre fields, so the order of the
    ''' branches matters.
    ''' </summary>
    Private Sub triangle55_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_2.MouseUpEvent
        ' Button value 2 is the right button. It swaps the visible piece for triangle55_3 at the
        ' same moment and does no placement, so the flags and the counter keep their values from
        ' the last drop.
        If e.button = 2 Then
            triangle55_2.Visible = False
            triangle55_3.Visible = True
            triangle55_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value, apart from 2 which exited
        ' above, still runs the placement logic below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False


        ' The tr flags record which sides matched on this drop only. They must be cleared first,
        ' because the branch guards and the counter test at the end read them, and a value left
        ' from the last drop would trigger the wrong branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values that this piece carries on its g, d and h sides. Each calculseul
        ' row pairs one of them with the value read from the neighbour that touches that side.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' The scan visits names with numbers 1 to 61 and the odd suffixes 1, 3 and 5, which makes
        ' 183 names. For each name it walks every control in Panel1 to find the one with that
        ' name, so a name with no matching control is skipped without an error.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also sit
                        ' higher than socle1's top minus one triangle height. That height test
                        ' appears only in this first scan of each branch, and the neighbour scans
                        ' below leave it out.
                        If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix. A length
                            ' of 12 runs past the end of the string and simply returns the rest,
                            ' so "triangle12_3" becomes "12_3" and couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' position test. After it, couleur holds the code for the candidate's
                            ' d side, and that code is only used if the position test below
                            ' passes.
                            couleur_triangle()
                            ' The test allows up to 10 pixels either way around the spot 30 pixels
                            ' right of the candidate. Example: candidate at Top 200, Left 100,
                            ' drop at Top 207, Left 122. Then 207 - 200 = 7 and 122 - 130 = -8,
                            ' both within range, so the piece snaps.
                            If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And triangle55_2.Left - (ctrl.Left + 30) <= 10 And triangle55_2.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only the codes 2 and 4 are accepted on a candidate's d side. Any
                                ' other code rejects the whole drop, even if another candidate
                                ' further on might have fit.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the value on the candidate's d side. It
                                    ' becomes the first operand of row 1 of the form.
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact grid spot. The neighbour tests
                                    ' below use strict equality, so they only work once the piece
                                    ' has been snapped here.
                                    triangle55_2.Top = ctrl.Top
                                    triangle55_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for the next drops.
                                    ' Its even suffix keeps it out of the odd-suffix scans here,
                                    ' and the overlap check excludes it by name.
                                    triangle55_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A refused code sends the piece back to triangle55_1's
                                    ' position and exits at once. No form opens and the counter
                                    ' does not change.
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This scan looks for the right-hand neighbour. It runs only after a snap, and the match
        ' is by exact coordinates, because placed pieces sit on snapped positions rather than
        ' within a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must be exactly 30 pixels to the right on the same
                                ' Top. Its g side is the one tested, and the accepted codes there
                                ' are 3 or 4.
                                If triangle55_2.Left + 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, paired with this
                                        ' piece's chiffre1d (8).
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This refusal comes after a snap had already disabled the
                                        ' piece, so the piece is enabled again to let it be
                                        ' dragged. trg1 stays 1, but the exit skips the form and
                                        ' the counter.
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The neighbour must be exactly 53 pixels higher at the same Left.
                                ' Its b side accepts any code from 1 to 4, and any other value
                                ' refuses the drop.
                                If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3, paired with chiffre1h (1). The
                                        ' case-2 branch writes this same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        triangle55_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' This overlap check runs whether or not a snap happened. It refuses the drop if any
        ' placed even-suffix piece (2, 4 or 6) sits at exactly the same Top and Left. The name
        ' test matters because this piece is itself even-suffixed and disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' When nothing snapped, the dropped position is compared as it stands.
                            ' So only an exact pixel match with a placed piece sends it back.
                            If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                triangle55_2.Enabled = True
                                triangle55_2.Top = triangle55_1.Top
                                triangle55_2.Left = triangle55_1.Left
                                triangle55_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul form is created for every kept drop, so several forms can be open
            ' at once. Show comes before the labels are filled, and the fields are written after
            ' the form is on screen.
            Dim calculseul1 As New calculseul

            calculseul1.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves the row-1 number and sign labels untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first. Example: a neighbour value of 9 against chiffre1g =
                ' 5 gives "9 - 5", while 3 gives "5 - 3". Equal values take the Else branch, which
                ' gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2. Example: 0.7 gives 2.4, which becomes 2. This only decides which operand
                ' is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a neighbour on the d side was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' Here the neighbour's g value meets this piece's d value, 8.
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 comes from the piece directly above, pairing its b value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If


            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With one neighbour it stays
            ' enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label that is in use gets nombrechiffre
            ' followed by " x". Row 1 always gets it, and rows 2 and 3 only when their flags are
            ' set.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '2eme gauche

        If trg1 = 0 Then

            ' This branch runs only when the first branch did not snap. It is a mirror image: the
            ' piece is tried 30 pixels to the left of a placed piece, which means its d side
            ' touches that piece's g side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g side is tested instead of its d side, so
                                ' the accepted codes are 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 100, drop at Left 65. Then 65 - (100
                                ' - 30) = -5, which is within range, so the piece snaps to Left
                                ' 70.
                                If triangle55_2.Top - ctrl.Top <= 10 And triangle55_2.Top - ctrl.Top >= -10 And triangle55_2.Left - (ctrl.Left - 30) <= 10 And triangle55_2.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle55_2.Top = ctrl.Top
                                        triangle55_2.Left = ctrl.Left - 30
                                        triangle55_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This scan looks for the left-hand neighbour, exactly 30 pixels left on the same Top,
            ' and tests its d side for the codes 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the third branch, which
                                            ' also fills it from a left-hand neighbour.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' As in the first branch, a piece exactly 53 pixels above supplies a b value. It goes
            ' into the shared chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle55_2.Top - 53 = ctrl3.Top And triangle55_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' This is the same exact-position overlap check as in the first branch. It runs even
            ' when this branch did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg2 = 1 Then

                ' The form is filled the same way as in the first branch, but the pairs are
                ' swapped: the snapped-to value chiffre2g goes with chiffre1d (8), and the left
                ' neighbour's chiffre3d goes with chiffre1g (5).
                Dim calculseul2 As New calculseul

                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This draws a new 1 or 2 each time, so each row's operand order for "x" is
                    ' chosen on its own.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the b value from above with chiffre1h, the same as row 3 in the
                ' first branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If


                ' Rows whose neighbour is missing get the same "/" filling as in the first branch.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If


                ' Labels m3 to m6 are written only for rows that were found.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '3eme haut

        If trg1 = 0 And trg2 = 0 Then


            ' This branch runs only when neither side placement snapped. It tries to hang the
            ' piece 53 pixels below a placed piece, whose b side accepts any code from 1 to 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The test subtracts 53 before applying the tolerance. Example:
                                ' candidate at Top 200, drop at Top 260. Then 260 - 200 - 53 = 7,
                                ' which is within range, so the piece snaps to Top 253. The Left
                                ' values must also be within 10 pixels.
                                If triangle55_2.Top - ctrl.Top - 53 <= 10 And triangle55_2.Top - ctrl.Top - 53 >= -10 And (triangle55_2.Left - ctrl.Left <= 10 And triangle55_2.Left - ctrl.Left >= -10) Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The snap puts the piece exactly 53 pixels below and on
                                        ' the same Left. That is the offset the neighbour scans
                                        ' expect.
                                        triangle55_2.Top = ctrl.Top + 53
                                        triangle55_2.Left = ctrl.Left
                                        triangle55_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_2.Top = triangle55_1.Top
                                        triangle55_2.Left = triangle55_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, the left-hand neighbour is tested here. It sets trd3 and
            ' chiffre3d with the same 2-or-4 rule used for d sides.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_2.Left - 30 = ctrl2.Left And triangle55_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour is tested here. It fills trh3 and chiffre4g, so in this
            ' branch row 3 holds a side pair rather than the pair with the piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 pixels to the right on the
                                    ' same Top, and its g side accepts the codes 3 or 4.
                                    If triangle55_2.Left + 30 = ctrl3.Left And triangle55_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_2.Top = triangle55_1.Top
                                            triangle55_2.Left = triangle55_1.Left
                                            triangle55_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check, applied after the third placement attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_2.Top = ctrl4.Top And triangle55_2.Left = ctrl4.Left And ctrl4.Name <> "triangle55_2" Then
                                    triangle55_2.Enabled = True
                                    triangle55_2.Top = triangle55_1.Top
                                    triangle55_2.Left = triangle55_1.Left
                                    triangle55_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim calculseul3 As New calculseul

                calculseul3.Show()
                If operation = 1 Then
                    ' Row 1 pairs the b value of the piece above (chiffre2b) with chiffre1h (1).
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the left neighbour's d value with chiffre1g (5), as in the
                        ' second branch.
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the right neighbour's g value (chiffre4g) with chiffre1d
                        ' (8).
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If


                ' The "/" filling works as in the other branches, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If


                ' Labels m5 and m6 follow trh3, the right-hand neighbour in this branch.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' If no branch snapped, the piece goes back to triangle55_1's position. It was never
        ' disabled on this path, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_2.Top = triangle55_1.Top
            triangle55_2.Left = triangle55_1.Left
        End If
        ' The counter rises only when a branch snapped and no refusal exited early. Each drop is
        ' counted once, because at most one trg flag can be set.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count. That count is not reset here, so it keeps growing
            ' across drops.
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
