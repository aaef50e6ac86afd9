' Handles the mouse release on the draggable piece triangle26_3 inside Panel1. A release with
' button 2 swaps the piece for triangle26_4; any other release tries to lock the piece next to a
' disabled piece. Three attempts run in order, each only if the earlier ones found nothing: beside
' a piece to its left, beside a piece to its right, then 53 px above a piece. Each attempt reads a
' color code through couleur_triangle and a number through chiffrage, using keys built from
' "coul", the neighbor's name suffix and a letter. After a snap, the piece's other sides are
' checked against further neighbors, an exact overlap with an odd-suffixed disabled piece is
' refused, and a new calculseul form is filled with one to three operand rows chosen by operation.
' A refused or unmatched drop returns the piece to triangle26_2's position; an accepted one raises
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any Exit Sub below leaves no form open and the counter unchanged. The handler reads and
    ''' writes many values outside its own scope (couleur, Chiffre, chiffred, chiffreg, chiffreh,
    ''' operation, compteurtriangle), so the order of assignments and calls matters throughout.
    ''' </summary>
    Private Sub triangle26_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_3.MouseUpEvent

        ' A release with button 2 skips all placement logic, so none of the flags below are reset
        ' and _mouseDown keeps its value.
        If e.button = 2 Then
            triangle26_3.Visible = False
            triangle26_4.Visible = True
            ' BringToFront puts triangle26_4 on top of the z-order so it is not hidden behind
            ' other controls in the panel.
            triangle26_4.BringToFront()
            Exit Sub


        End If
        ' Only button 1 clears the drag flag. Any other button value except 2 still runs the
        ' placement logic with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 record which attempt
        ' snapped the piece. The trd and trh flags record whether a second and a third operand row
        ' were found for that attempt, so stale values from an earlier drop can never open extra
        ' rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three numbers, reassigned on every release. Across all three attempts,
        ' chiffre1g is paired with the number of the piece 30 px to the left, chiffre1d with the
        ' piece 30 px to the right, and chiffre1b with the piece 53 px below.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 5
        ' First attempt: find a disabled piece named triangle1..61 with suffix _2, _4 or _6 whose
        ' spot 30 px to its right lies near the drop point. Scanning even suffixes only keeps
        ' triangle26_3 itself out of this search.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name is matched against the whole Panel1.Controls collection. One
                ' scan therefore costs 61 x 3 names times the number of controls, and names with
                ' no control are simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already locked in place. The
                        ' height test keeps only pieces whose Top lies more than one triangle1_1
                        ' height above socle1. With socle1.Top = 400 and a height of 50, Top 349
                        ' qualifies and Top 350 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle12_4 gives the key coul12_4d. Couleur1 must be set before
                            ' couleur_triangle runs, and couleur is read right after that call.
                            Couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px on both axes around the spot 30 px right of
                            ' the neighbor. A neighbor at Left 100, Top 200 accepts a drop at Left
                            ' 137, Top 195 (offsets 7 and -5) but not one at Left 141. The scan
                            ' does not stop after a snap, so later candidates are tested against
                            ' the new position.
                            If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And (triangle26_3.Left - (ctrl.Left + 30) <= 10 And triangle26_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 accepts this neighbor. Any other value sends
                                ' the piece back and ends the handler before a form can open.
                                If couleur = 1 Or couleur = 4 Then
                                    ' Chiffre takes the same key so chiffrage can supply chiffred.
                                    ' Its value is copied into chiffre2d, the neighbor operand of
                                    ' the first row.
                                    Chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact grid spot and disabled.
                                    ' The neighbor and overlap checks that follow compare
                                    ' coordinates with = rather than a window, so they depend on
                                    ' these exact values.
                                    triangle26_3.Top = ctrl.Top
                                    triangle26_3.Left = ctrl.Left + 30
                                    triangle26_3.Enabled = False

                                    ' trg1 both gates the two follow-up neighbor scans and selects
                                    ' the form filling for this attempt.
                                    trg1 = 1
                                Else

                                    ' Refused: the piece returns to triangle26_2's position.
                                    ' Leaving here means no form, no counter change and no further
                                    ' attempts.
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left


                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next
        ' With the piece snapped, look for a disabled even-suffixed piece exactly 30 px to its
        ' right on the same Top. Its g-keyed number becomes the neighbor operand of the second
        ' row.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                Couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the piece was just placed
                                ' onto grid coordinates.
                                If triangle26_3.Left + 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then
                                    ' Colors 2 and 4 accept. The number goes to chiffre3g, and
                                    ' trd1 enables the second row of the form.
                                    If couleur = 2 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbor with the wrong color undoes the whole snap.
                                        ' The piece goes back to triangle26_2's spot and is
                                        ' enabled again, because the first snap disabled it.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If
        ' Same check for a piece exactly 53 px below at the same Left. It uses an h key and
        ' accepts colors 3 and 4, filling the third row through chiffre4h and trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                Couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Undo the snap exactly as for a side mismatch.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' Overlap check, run whether or not the first attempt snapped. Any disabled piece with
        ' suffix _1, _3 or _5 at exactly this piece's Top and Left sends it back. The name test is
        ' needed because triangle26_3 is itself odd-suffixed and disabled after a snap, so it
        ' would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then


                                ' The piece is re-enabled and returned to triangle26_2's spot, and
                                ' leaving here prevents the form and the counter update.
                                triangle26_3.Enabled = True
                                triangle26_3.Top = triangle26_2.Top
                                triangle26_3.Left = triangle26_2.Left
                                triangle26_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Success for the first attempt: a new calculseul form opens on each accepted drop. It is
        ' shown first and its labels are set afterwards. octe is local, so this handler keeps no
        ' reference to the form once it returns.
        If trg1 = 1 Then
            Dim octe As New calculseul
            octe.Show()
            ' Timer2 is started and valide is set to "1" whenever a calculation form opens, in
            ' each of the three attempts.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the neighbor's chiffre2d with chiffre1g. For operation 1 (+) the order
            ' is fixed. For 2 (-) and 4 (:) the value that wins the > test goes first, so
            ' chiffre2d = 3 gives "4 - 3", and equal values take the Else branch. For 3 (x) the
            ' order is random. Any other operation value leaves the row's labels untouched.
            If operation = 1 Then
                octe.chiffre1.Text = chiffre2d
                octe.chiffre2.Text = chiffre1g
                octe.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    octe.chiffre1.Text = chiffre2d
                    octe.chiffre2.Text = chiffre1g
                Else
                    octe.chiffre1.Text = chiffre1g
                    octe.chiffre2.Text = chiffre2d
                End If
                octe.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2 with roughly equal chance, and it picks which operand is written
                ' first.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    octe.chiffre1.Text = chiffre2d
                    octe.chiffre2.Text = chiffre1g
                Else
                    octe.chiffre1.Text = chiffre1g
                    octe.chiffre2.Text = chiffre2d
                End If
                octe.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    octe.chiffre1.Text = chiffre2d
                    octe.chiffre2.Text = chiffre1g
                Else
                    octe.chiffre1.Text = chiffre1g
                    octe.chiffre2.Text = chiffre2d
                End If
                octe.signe1.Text = ":"
            End If

            ' Row 2 pairs chiffre3g from the right-hand neighbor with chiffre1d, using the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    octe.chiffre3.Text = chiffre3g
                    octe.chiffre4.Text = chiffre1d
                    octe.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        octe.chiffre3.Text = chiffre3g
                        octe.chiffre4.Text = chiffre1d
                    Else
                        octe.chiffre3.Text = chiffre1d
                        octe.chiffre4.Text = chiffre3g
                    End If
                    octe.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        octe.chiffre3.Text = chiffre3g
                        octe.chiffre4.Text = chiffre1d
                    Else
                        octe.chiffre3.Text = chiffre1d
                        octe.chiffre4.Text = chiffre3g
                    End If
                    octe.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        octe.chiffre3.Text = chiffre3g
                        octe.chiffre4.Text = chiffre1d
                    Else
                        octe.chiffre3.Text = chiffre1d
                        octe.chiffre4.Text = chiffre3g
                    End If
                    octe.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs chiffre4h from the piece below with chiffre1b, with the same ordering
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    octe.chiffre5.Text = chiffre4h

                    octe.chiffre6.Text = chiffre1b
                    octe.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        octe.chiffre5.Text = chiffre4h
                        octe.chiffre6.Text = chiffre1b
                    Else
                        octe.chiffre5.Text = chiffre1b
                        octe.chiffre6.Text = chiffre4h
                    End If
                    octe.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        octe.chiffre5.Text = chiffre4h
                        octe.chiffre6.Text = chiffre1b
                    Else
                        octe.chiffre5.Text = chiffre1b
                        octe.chiffre6.Text = chiffre4h
                    End If
                    octe.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        octe.chiffre5.Text = chiffre4h
                        octe.chiffre6.Text = chiffre1b
                    Else
                        octe.chiffre5.Text = chiffre1b
                        octe.chiffre6.Text = chiffre4h
                    End If
                    octe.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbor shows "/" in both operands and its result. The
            ' result control is disabled so it takes no input.
            If trd1 = 0 Then
                octe.chiffre3.Text = "/"
                octe.chiffre4.Text = "/"
                octe.resultat2.Text = "/"
                octe.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                octe.chiffre5.Text = "/"
                octe.chiffre6.Text = "/"
                octe.resultat3.Text = "/"
                octe.resultat3.Enabled = False
            End If
            ' When neither extra row is active, the total control is also blanked and disabled,
            ' leaving only row 1 in use.
            If trd1 = 0 And trh1 = 0 Then
                octe.total.Text = "/"
                octe.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row gets multiplier labels built from
            ' nombrechiffre, so nombrechiffre = 3 gives "3 x". Rows 2 and 3 get them only when
            ' their neighbor was found.
            If chiffremultiple = 1 Then
                octe.m1.Text = nombrechiffre & " x"
                octe.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    octe.m3.Text = nombrechiffre & " x"
                    octe.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    octe.m5.Text = nombrechiffre & " x"
                    octe.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If
        ' Second attempt, only when the first found nothing. The drop must lie within ±10 px of
        ' the spot 30 px left of a disabled even-suffixed piece above socle1, and that neighbor's
        ' g-keyed color must be 2 or 4. For a neighbor at Left 100, Top 200, a drop at Left 65,
        ' Top 204 snaps to Left 70, Top 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left - 30) <= 10 And triangle26_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first row's neighbor operand and
                                        ' is later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle26_3.Top = ctrl.Top
                                        triangle26_3.Left = ctrl.Left - 30
                                        triangle26_3.Enabled = False

                                        ' gauche = 1 marks that this attempt snapped; nothing in
                                        ' this handler resets it.
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        ' A neighbor with the wrong color sends the piece back to
                                        ' triangle26_2's spot and ends the handler.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left


                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' With the piece now left of its neighbor, its other side is checked. A disabled piece
            ' exactly 30 px further left, d-keyed with colors 1 or 4, feeds chiffre3d and sets
            ' trd2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here undoes the snap and re-enables the
                                            ' piece, as in the first attempt.
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' Below check as in the first attempt, recorded in trh2. chiffre4h is the same value
            ' holder used by every attempt's third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Overlap check for the position reached in the second attempt, with the same
            ' self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then

                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Form for the second attempt. Row 1 pairs chiffre2g (neighbor to the right) with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with
            ' chiffre1b. Each row uses the same per-operation ordering and random order for x as
            ' the first attempt.
            If trg2 = 1 Then
                Dim octe As New calculseul
                octe.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    octe.chiffre1.Text = chiffre2g
                    octe.chiffre2.Text = chiffre1d
                    octe.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        octe.chiffre1.Text = chiffre2g
                        octe.chiffre2.Text = chiffre1d
                    Else
                        octe.chiffre1.Text = chiffre1d
                        octe.chiffre2.Text = chiffre2g
                    End If
                    octe.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        octe.chiffre1.Text = chiffre2g
                        octe.chiffre2.Text = chiffre1d
                    Else
                        octe.chiffre1.Text = chiffre1d
                        octe.chiffre2.Text = chiffre2g
                    End If
                    octe.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        octe.chiffre1.Text = chiffre2g
                        octe.chiffre2.Text = chiffre1d
                    Else
                        octe.chiffre1.Text = chiffre1d
                        octe.chiffre2.Text = chiffre2g
                    End If
                    octe.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        octe.chiffre3.Text = chiffre3d
                        octe.chiffre4.Text = chiffre1g
                        octe.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        octe.chiffre5.Text = chiffre4h
                        octe.chiffre6.Text = chiffre1b
                        octe.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled exactly as in the first attempt, and the
                ' total too when both extra rows are missing.
                If trd2 = 0 Then
                    octe.chiffre3.Text = "/"
                    octe.chiffre4.Text = "/"
                    octe.resultat2.Text = "/"
                    octe.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    octe.chiffre5.Text = "/"
                    octe.chiffre6.Text = "/"
                    octe.resultat3.Text = "/"
                    octe.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    octe.total.Text = "/"
                    octe.total.Enabled = False
                End If
                ' Multiplier labels for row 1, plus rows 2 and 3 only when trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    octe.m1.Text = nombrechiffre & " x"
                    octe.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        octe.m3.Text = nombrechiffre & " x"
                        octe.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        octe.m5.Text = nombrechiffre & " x"
                        octe.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If
        ' Third attempt, only when neither side snap happened. The piece must land within ±10 px
        ' of the spot 53 px above a disabled even-suffixed piece, keyed with h and colors 3 or 4.
        ' For a neighbor at Top 300, a drop at Top 250 gives 250 - 300 + 53 = 3, so the piece
        ' snaps to Top 247 at the neighbor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle26_3.Top - ctrl.Top + 53 <= 10 And triangle26_3.Top - ctrl.Top + 53 >= -10 And triangle26_3.Left - ctrl.Left <= 10 And triangle26_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first row's neighbor operand and
                                        ' is later paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle26_3.Top = ctrl.Top - 53
                                        triangle26_3.Left = ctrl.Left
                                        triangle26_3.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' Wrong color: the piece returns to triangle26_2's spot
                                        ' and the handler ends.
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left


                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' From the snapped spot, a disabled piece exactly 30 px to the left, d-keyed with
            ' colors 1 or 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' A disabled piece exactly 30 px to the right, g-keyed with colors 2 or 4, stores its
            ' number in chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle26_3.Left + 30 = ctrl3.Left And triangle26_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' Overlap check for the third attempt's position, which refuses the drop if an
            ' odd-suffixed disabled piece sits at the same Top and Left.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then


                                    triangle26_3.Enabled = True
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third attempt. Row 1 pairs chiffre2h with chiffre1b, row 2 pairs
            ' chiffre3d with chiffre1g when trd3 is set, and row 3 follows trh3. All rows use the
            ' same ordering rules as the other attempts.
            If trg3 = 1 Then

                Dim octe As New calculseul
                octe.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    octe.chiffre1.Text = chiffre2h
                    octe.chiffre2.Text = chiffre1b
                    octe.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        octe.chiffre1.Text = chiffre2h
                        octe.chiffre2.Text = chiffre1b
                    Else
                        octe.chiffre1.Text = chiffre1b
                        octe.chiffre2.Text = chiffre2h
                    End If
                    octe.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        octe.chiffre1.Text = chiffre2h
                        octe.chiffre2.Text = chiffre1b
                    Else
                        octe.chiffre1.Text = chiffre1b
                        octe.chiffre2.Text = chiffre2h
                    End If
                    octe.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        octe.chiffre1.Text = chiffre2h
                        octe.chiffre2.Text = chiffre1b
                    Else
                        octe.chiffre1.Text = chiffre1b
                        octe.chiffre2.Text = chiffre2h
                    End If
                    octe.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        octe.chiffre3.Text = chiffre3d
                        octe.chiffre4.Text = chiffre1g
                        octe.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            octe.chiffre3.Text = chiffre3d
                            octe.chiffre4.Text = chiffre1g
                        Else
                            octe.chiffre3.Text = chiffre1g
                            octe.chiffre4.Text = chiffre3d
                        End If
                        octe.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        octe.chiffre5.Text = chiffre4h
                        octe.chiffre6.Text = chiffre1b
                        octe.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            octe.chiffre5.Text = chiffre4h
                            octe.chiffre6.Text = chiffre1b
                        Else
                            octe.chiffre5.Text = chiffre1b
                            octe.chiffre6.Text = chiffre4h
                        End If
                        octe.signe3.Text = ":"
                    End If
                End If
                ' Rows whose flag is 0 are blanked with "/" and disabled, and the total is too
                ' when both extra flags are 0.
                If trd3 = 0 Then
                    octe.chiffre3.Text = "/"
                    octe.chiffre4.Text = "/"
                    octe.resultat2.Text = "/"
                    octe.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    octe.chiffre5.Text = "/"
                    octe.chiffre6.Text = "/"
                    octe.resultat3.Text = "/"
                    octe.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    octe.total.Text = "/"
                    octe.total.Enabled = False
                End If
                ' Multiplier labels for row 1, plus rows 2 and 3 only when trd3 or trh3 is set.
                If chiffremultiple = 1 Then
                    octe.m1.Text = nombrechiffre & " x"
                    octe.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        octe.m3.Text = nombrechiffre & " x"
                        octe.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        octe.m5.Text = nombrechiffre & " x"
                        octe.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If
        ' Only a snap that survived the color and overlap checks reaches this point, because every
        ' refusal exits earlier. It adds one to compteurtriangle, which is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt snapped, so the piece goes back to triangle26_2's spot. Enabled is not
        ' changed here because no snap disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle26_3.Top = triangle26_2.Top
            triangle26_3.Left = triangle26_2.Left
        End If
    End Sub
End Class
