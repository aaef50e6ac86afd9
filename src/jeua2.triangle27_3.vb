' Handles a mouse-button release over the piece triangle27_3 on Panel1 by trying to attach it to a
' disabled piece already on the board and checking that the touching sides agree. Three anchor
' positions are tried in turn, each only when the previous one found nothing (trg1, trg2, trg3):
' to the right of a piece, to the left of a piece, then above a piece. Side colors and numbers
' come through couleur_triangle and chiffrage, which exchange data with this handler through the
' shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreh. A mismatch or an overlap
' sends the piece back onto triangle27_2's Top and Left and ends the handler. A successful snap
' opens a calculseul window with one arithmetic row per matched side and increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button path, the handler ends in one of two ways: the piece is snapped
    ''' next to a placed piece with a calculseul window open, or it is moved back onto
    ''' triangle27_2's Top and Left.
    ''' </summary>
    Private Sub triangle27_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_3.MouseUpEvent

        ' The right button hides this piece and shows triangle27_4 in front of it. The placement
        ' checks below do not run afterwards.
        If e.button = 2 Then
            triangle27_3.Visible = False
            triangle27_4.Visible = True
            triangle27_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a middle-button release still runs every
        ' placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are fields, so they are cleared on every release; otherwise matches from
        ' an earlier drop would carry into this one. trgN records that attempt N snapped the
        ' piece, trdN that a side neighbour also matched, and trhN that a piece 53 pixels lower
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
        '1er triangle noir d'origine

        chiffre1g = 7
        ' chiffre1g, chiffre1d and chiffre1b are this piece's own fixed values. In each calculator
        ' row one of them is paired with a value read from a neighbour, for example chiffre1g with
        ' chiffre2d from the anchor in the first attempt.
        chiffre1d = 5
        chiffre1b = 4

        ' First attempt: find a placed piece whose right side the piece was dropped against. Only
        ' names ending in _2, _4 or _6 are built, for numbers 1 to 61, and each name costs a full
        ' pass over Panel1.Controls, so this scan walks the control list 183 times.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                ' A control counts only when its Name equals the rebuilt string exactly, so pieces
                ' outside Panel1 are never found, and a number with no such control simply matches
                ' nothing.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' An anchor must already be disabled, which is the same mark this handler
                        ' gives triangle27_3 when it snaps. It must also lie higher than socle1's
                        ' Top minus triangle1_1's Height, so pieces at or below that line never
                        ' serve as a first anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives couleur1 = "coul12_4d"; the final
                            ' letter chooses which side of the anchor is asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()

                            ' Snap window: both offsets from the slot just right of the anchor
                            ' (anchor Left + 30, same Top) must be within 10 either way. Example:
                            ' anchor at Left 100, Top 200 and a drop at Left 135, Top 195 give 135
                            ' - 130 = 5 and 195 - 200 = -5, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left + 30) <= 10 And triangle27_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's d color must be 1 or 4 for the join to count. Any
                                ' other value sends the piece back and ends the handler, so no
                                ' calculator opens and the counter does not change.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage runs on the same coul
                                    ' name and is kept in chiffre2d, the anchor's operand for row
                                    ' 1.
                                    chiffre2d = chiffred

                                    ' The piece moves onto the exact slot and is disabled, so the
                                    ' exact-equality neighbour checks below can compare its Top
                                    ' and Left directly. The scan does not stop here: later names
                                    ' are still compared against the new position.
                                    triangle27_3.Top = ctrl.Top
                                    triangle27_3.Left = ctrl.Left + 30
                                    triangle27_3.Enabled = False
                                    trg1 = 1
                                Else

                                    ' On a color mismatch the piece returns to triangle27_2's
                                    ' position; Enabled is left as it was.
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next




            Next
        Next
        'trg1
        If trg1 = 1 Then


            'triangle trou a gauche
            For c = 1 To 61
                ' Runs only after the first attempt snapped. Looks for a disabled piece exactly 30
                ' pixels to the right on the same Top and asks for its g color. No socle1 limit
                ' applies, and the test uses exact equality, so a piece even one pixel off does
                ' not count.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with triangle27_3 snapped at Left 130, Top 200, only a
                                ' piece at Left 160, Top 200 matches.
                                If triangle27_3.Left + 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then


                                    ' A g color of 2 or 4 joins. chiffreg is kept in chiffre3g for
                                    ' row 2, and trd1 records the match.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        'triangle ferme a droite
                                        trd1 = 1
                                    Else

                                        ' A side mismatch undoes the snap: the piece returns, is
                                        ' enabled again and the handler ends, even though trg1 is
                                        ' already 1, so no window opens and nothing is counted.
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If 'trd1
        'trh1
        If trg1 = 1 Then
            'trame en bas agauche
            For f = 1 To 61
                ' Lower-neighbour check for the first attempt: a disabled piece exactly 53 pixels
                ' lower with the same Left, judged on its h color. Its value goes to chiffre4h for
                ' row 3.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: triangle27_3 at Top 200, Left 130 pairs only with a
                                ' piece at Top 253, Left 130.
                                If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then

                                    ' An h color of 3 or 4 joins. Any other value undoes the snap
                                    ' in the same way as a side mismatch, so the piece is kept
                                    ' only when every neighbour these checks find agrees.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If 'trh1


        ' Overlap check over the odd-numbered names (_1, _3, _5), which include triangle27_3
        ' itself; the Name test below excludes it. If another disabled odd piece sits on exactly
        ' the same Top and Left, the drop is refused. This runs even when trg1 is 0, when the
        ' piece is still where it was dropped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' Enabled is set True before and after the move, and the handler
                            ' returns before any window opens or the counter changes.
                            If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                triangle27_3.Enabled = True

                                triangle27_3.Top = triangle27_2.Top
                                triangle27_3.Left = triangle27_2.Left
                                triangle27_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise window for the first attempt. Show is non-modal, so the handler
        ' keeps filling the labels after the window appears. Row 1 always pairs chiffre2d with
        ' chiffre1g; rows 2 and 3 are filled only when trd1 or trh1 recorded a match.
        If trg1 = 1 Then
            Dim calculator1 As New calculseul
            calculator1.Show()
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves this row's operands and sign as calculseul created them.
            If operation = 1 Then
                calculator1.chiffre1.Text = chiffre2d
                calculator1.chiffre2.Text = chiffre1g
                calculator1.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For - the larger value goes first. For example, chiffre2d 3 and chiffre1g 7 show
                ' as 7 - 3. On a tie the Else branch puts chiffre1g first, and the numbers look
                ' the same either way.
                If chiffre2d > chiffre1g Then
                    calculator1.chiffre1.Text = chiffre2d
                    calculator1.chiffre2.Text = chiffre1g
                Else
                    calculator1.chiffre1.Text = chiffre1g
                    calculator1.chiffre2.Text = chiffre2d
                End If

                calculator1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or
                ' 2, each about half the time. For multiplication the operand order is therefore
                ' random. Randomize reseeds from the system timer on each call, and mul is a
                ' shared field that each row overwrites.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculator1.chiffre1.Text = chiffre2d
                    calculator1.chiffre2.Text = chiffre1g
                Else
                    calculator1.chiffre1.Text = chiffre1g
                    calculator1.chiffre2.Text = chiffre2d
                End If
                calculator1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so 2 and 8 show as 8 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    calculator1.chiffre1.Text = chiffre2d
                    calculator1.chiffre2.Text = chiffre1g
                Else
                    calculator1.chiffre1.Text = chiffre1g
                    calculator1.chiffre2.Text = chiffre2d
                End If

                calculator1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d and
            ' follows the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculator1.chiffre3.Text = chiffre3g
                    calculator1.chiffre4.Text = chiffre1d
                    calculator1.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculator1.chiffre3.Text = chiffre3g
                        calculator1.chiffre4.Text = chiffre1d
                    Else
                        calculator1.chiffre3.Text = chiffre1d
                        calculator1.chiffre4.Text = chiffre3g
                    End If

                    calculator1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculator1.chiffre3.Text = chiffre3g
                        calculator1.chiffre4.Text = chiffre1d
                    Else
                        calculator1.chiffre3.Text = chiffre1d
                        calculator1.chiffre4.Text = chiffre3g
                    End If
                    calculator1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculator1.chiffre3.Text = chiffre3g
                        calculator1.chiffre4.Text = chiffre1d
                    Else
                        calculator1.chiffre3.Text = chiffre1d
                        calculator1.chiffre4.Text = chiffre3g
                    End If

                    calculator1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculator1.chiffre5.Text = chiffre4h
                    calculator1.chiffre6.Text = chiffre1b
                    calculator1.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculator1.chiffre5.Text = chiffre4h
                        calculator1.chiffre6.Text = chiffre1b
                    Else
                        calculator1.chiffre5.Text = chiffre1b
                        calculator1.chiffre6.Text = chiffre4h
                    End If

                    calculator1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculator1.chiffre5.Text = chiffre4h
                        calculator1.chiffre6.Text = chiffre1b
                    Else
                        calculator1.chiffre5.Text = chiffre1b
                        calculator1.chiffre6.Text = chiffre4h
                    End If
                    calculator1.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculator1.chiffre5.Text = chiffre4h
                        calculator1.chiffre6.Text = chiffre1b
                    Else
                        calculator1.chiffre5.Text = chiffre1b
                        calculator1.chiffre6.Text = chiffre4h
                    End If

                    calculator1.signe3.Text = ":"
                End If


            End If
            ' Rows with no match show / in both operands and the result, and that result box is
            ' disabled.
            If trd1 = 0 Then
                calculator1.chiffre3.Text = "/"
                calculator1.chiffre4.Text = "/"
                calculator1.resultat2.Text = "/"
                calculator1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculator1.chiffre5.Text = "/"
                calculator1.chiffre6.Text = "/"
                calculator1.resultat3.Text = "/"
                calculator1.resultat3.Enabled = False
            End If
            ' When neither extra row matched, the total box is disabled as well, so only row 1's
            ' result remains to fill in.
            If trd1 = 0 And trh1 = 0 Then
                calculator1.total.Text = "/"
                calculator1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, m1 and m2 always get the text nombrechiffre & " x". m3
            ' and m4 get it only with a row-2 match, and m5 and m6 only with a row-3 match; the
            ' others keep their text.
            If chiffremultiple = 1 Then
                calculator1.m1.Text = nombrechiffre & " x"
                calculator1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculator1.m3.Text = nombrechiffre & " x"
                    calculator1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculator1.m5.Text = nombrechiffre & " x"
                    calculator1.m6.Text = nombrechiffre & " x"
                End If

            End If 'chiffremultiple

        End If '1er bloc


        '//////////////////////////////////////////////////////////////////////////


        '/////////////////////////////////////////////////////
        'si trg1= 0
        If trg1 = 0 Then
            'triangle trou a gauche deuxieme facture
            For a = 1 To 61
                ' Second attempt, reached only when the first found no anchor. It uses the same
                ' scan, but the slot is 30 pixels left of the anchor, so the piece ends up on the
                ' anchor's left and the anchor's g color is asked for. Anchors are again disabled
                ' even-numbered pieces above socle1's Top minus triangle1_1's Height.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 160, Top 200 and a drop at Left 128, Top
                                ' 208 give 128 - 130 = -2 and 208 - 200 = 8, both within 10, so
                                ' the piece snaps to Left 130, Top 200.
                                If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left - 30) <= 10 And triangle27_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g color of 2 or 4 joins. chiffreg goes to chiffre2g, and
                                    ' gauche is set to 1 together with trg2. Any other color sends
                                    ' the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_3.Top = ctrl.Top
                                        triangle27_3.Left = ctrl.Left - 30
                                        triangle27_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            'trg2
            If trg2 = 1 Then
                'triangle trou a droite
                For c = 1 To 61
                    ' With the piece now on an anchor's left, this looks for a disabled piece
                    ' exactly 30 pixels further left on the same Top. It is judged on its d color
                    ' (1 or 4), and its value goes to chiffre3d.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: piece at Left 130, Top 200 matches only a piece at
                                    ' Left 100, Top 200.
                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'triangle ferme a droite
                                            trd2 = 1
                                        Else

                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If 'trd2
            'trh2
            If trg2 = 1 Then
                'trame en bas agauche
                For f = 1 To 61
                    ' Same lower-neighbour check as in the first attempt, writing the same
                    ' chiffre4h field. The first attempt's lower check did not run on this path
                    ' because trg1 is 0.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If 'trh2


            ' Same overlap refusal as after the first attempt, applied to the position just
            ' chosen.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                    triangle27_3.Enabled = True

                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Second attempt's window. Row 1 pairs the anchor's chiffre2g with this piece's
            ' chiffre1d, row 2 the left neighbour's chiffre3d with chiffre1g, and row 3 the lower
            ' neighbour's chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculator2 As New calculseul
                calculator2.Show()
                If operation = 1 Then
                    calculator2.chiffre1.Text = chiffre2g
                    calculator2.chiffre2.Text = chiffre1d
                    calculator2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Operand ordering for -, x and : follows the same rules as in the first
                    ' window.
                    If chiffre2g > chiffre1d Then
                        calculator2.chiffre1.Text = chiffre2g
                        calculator2.chiffre2.Text = chiffre1d
                    Else
                        calculator2.chiffre1.Text = chiffre1d
                        calculator2.chiffre2.Text = chiffre2g
                    End If

                    calculator2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculator2.chiffre1.Text = chiffre2g
                        calculator2.chiffre2.Text = chiffre1d
                    Else
                        calculator2.chiffre1.Text = chiffre1d
                        calculator2.chiffre2.Text = chiffre2g
                    End If
                    calculator2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculator2.chiffre1.Text = chiffre2g
                        calculator2.chiffre2.Text = chiffre1d
                    Else
                        calculator2.chiffre1.Text = chiffre1d
                        calculator2.chiffre2.Text = chiffre2g
                    End If

                    calculator2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculator2.chiffre3.Text = chiffre3d
                        calculator2.chiffre4.Text = chiffre1g
                        calculator2.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculator2.chiffre3.Text = chiffre3d
                            calculator2.chiffre4.Text = chiffre1g
                        Else
                            calculator2.chiffre3.Text = chiffre1g
                            calculator2.chiffre4.Text = chiffre3d
                        End If

                        calculator2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculator2.chiffre3.Text = chiffre3d
                            calculator2.chiffre4.Text = chiffre1g
                        Else
                            calculator2.chiffre3.Text = chiffre1g
                            calculator2.chiffre4.Text = chiffre3d
                        End If
                        calculator2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculator2.chiffre3.Text = chiffre3d
                            calculator2.chiffre4.Text = chiffre1g
                        Else
                            calculator2.chiffre3.Text = chiffre1g
                            calculator2.chiffre4.Text = chiffre3d
                        End If

                        calculator2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculator2.chiffre5.Text = chiffre4h
                        calculator2.chiffre6.Text = chiffre1b
                        calculator2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculator2.chiffre5.Text = chiffre4h
                            calculator2.chiffre6.Text = chiffre1b
                        Else
                            calculator2.chiffre5.Text = chiffre1b
                            calculator2.chiffre6.Text = chiffre4h
                        End If

                        calculator2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculator2.chiffre5.Text = chiffre4h
                            calculator2.chiffre6.Text = chiffre1b
                        Else
                            calculator2.chiffre5.Text = chiffre1b
                            calculator2.chiffre6.Text = chiffre4h
                        End If
                        calculator2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculator2.chiffre5.Text = chiffre4h
                            calculator2.chiffre6.Text = chiffre1b
                        Else
                            calculator2.chiffre5.Text = chiffre1b
                            calculator2.chiffre6.Text = chiffre4h
                        End If

                        calculator2.signe3.Text = ":"
                    End If


                End If
                ' The / filling, the disabled result boxes and the chiffremultiple labels follow
                ' the first window's rules, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculator2.chiffre3.Text = "/"
                    calculator2.chiffre4.Text = "/"
                    calculator2.resultat2.Text = "/"
                    calculator2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculator2.chiffre5.Text = "/"
                    calculator2.chiffre6.Text = "/"
                    calculator2.resultat3.Text = "/"
                    calculator2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculator2.total.Text = "/"
                    calculator2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculator2.m1.Text = nombrechiffre & " x"
                    calculator2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculator2.m3.Text = nombrechiffre & " x"
                        calculator2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculator2.m5.Text = nombrechiffre & " x"
                        calculator2.m6.Text = nombrechiffre & " x"
                    End If

                End If 'chiffremultiple

            End If 'trg2




        End If 'trg1=0
        '/////////////////////////////////////////////////////
        'si trg1= 0
        If trg1 = 0 And trg2 = 0 Then
            'triangle trou a gauche deuxieme facture

            For a = 1 To 61
                ' Third attempt, reached only when neither side attempt snapped. The piece has to
                ' be dropped above an anchor, so the slot is 53 pixels above the anchor's Top with
                ' the same Left, and the anchor's h color is asked for.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 to the Top difference measures the distance from the
                                ' slot above the anchor. Example: anchor at Top 300, Left 100 and
                                ' a drop at Top 250, Left 104 give 250 - 300 + 53 = 3 and 4, so
                                ' the piece snaps to Top 247, Left 100.
                                If triangle27_3.Top - ctrl.Top + 53 <= 10 And triangle27_3.Top - ctrl.Top + 53 >= -10 And triangle27_3.Left - ctrl.Left <= 10 And triangle27_3.Left - ctrl.Left >= -10 Then
                                    ' An h color of 3 or 4 joins and chiffreh goes to chiffre2h;
                                    ' otherwise the piece goes back to triangle27_2 and the
                                    ' handler ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle27_3.Top = ctrl.Top - 53
                                        triangle27_3.Left = ctrl.Left
                                        triangle27_3.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next
            '(trg3
            If trg3 = 1 Then
                'triangle trou a droite
                For c = 1 To 61
                    ' Two side checks follow. The first looks for a disabled piece exactly 30
                    ' pixels left (its d color, kept in chiffre3d). The second looks for one
                    ' exactly 30 pixels right (its g color, kept in chiffre3g). Either match sets
                    ' trd3.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'triangle ferme a droite
                                            trd3 = 1
                                        Else

                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If 'trd3
            If trg3 = 1 Then
                'triangle trou a droite
                For f = 1 To 61
                    ' No lower check exists in this attempt, so trh3 stays at the 0 set at the top
                    ' of the handler.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: piece at Left 100, Top 247 matches only a piece at
                                    ' Left 130, Top 247.
                                    If triangle27_3.Left + 30 = ctrl3.Left And triangle27_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            'triangle ferme a droite
                                            trd3 = 1
                                        Else

                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If 'trd3


            ' Same overlap refusal as in the other attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                    triangle27_3.Enabled = True

                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Third attempt's window: row 1 pairs the lower anchor's chiffre2h with this piece's
            ' chiffre1b, and row 2 uses chiffre3d with chiffre1g whichever side set trd3.
            If trg3 = 1 Then
                Dim calculator3 As New calculseul
                calculator3.Show()
                If operation = 1 Then
                    calculator3.chiffre1.Text = chiffre2h
                    calculator3.chiffre2.Text = chiffre1b
                    calculator3.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculator3.chiffre1.Text = chiffre2h
                        calculator3.chiffre2.Text = chiffre1b
                    Else
                        calculator3.chiffre1.Text = chiffre1b
                        calculator3.chiffre2.Text = chiffre2h
                    End If

                    calculator3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculator3.chiffre1.Text = chiffre2h
                        calculator3.chiffre2.Text = chiffre1b
                    Else
                        calculator3.chiffre1.Text = chiffre1b
                        calculator3.chiffre2.Text = chiffre2h
                    End If
                    calculator3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculator3.chiffre1.Text = chiffre2h
                        calculator3.chiffre2.Text = chiffre1b
                    Else
                        calculator3.chiffre1.Text = chiffre1b
                        calculator3.chiffre2.Text = chiffre2h
                    End If

                    calculator3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculator3.chiffre3.Text = chiffre3d
                        calculator3.chiffre4.Text = chiffre1g
                        calculator3.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculator3.chiffre3.Text = chiffre3d
                            calculator3.chiffre4.Text = chiffre1g
                        Else
                            calculator3.chiffre3.Text = chiffre1g
                            calculator3.chiffre4.Text = chiffre3d
                        End If

                        calculator3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculator3.chiffre3.Text = chiffre3d
                            calculator3.chiffre4.Text = chiffre1g
                        Else
                            calculator3.chiffre3.Text = chiffre1g
                            calculator3.chiffre4.Text = chiffre3d
                        End If
                        calculator3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculator3.chiffre3.Text = chiffre3d
                            calculator3.chiffre4.Text = chiffre1g
                        Else
                            calculator3.chiffre3.Text = chiffre1g
                            calculator3.chiffre4.Text = chiffre3d
                        End If

                        calculator3.signe2.Text = ":"
                    End If
                End If
                ' trh3 is not raised in this attempt, so this row is skipped and the trh3 = 0
                ' branch below always fills row 3 with /.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculator3.chiffre5.Text = chiffre4h
                        calculator3.chiffre6.Text = chiffre1b
                        calculator3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculator3.chiffre5.Text = chiffre4h
                            calculator3.chiffre6.Text = chiffre1b
                        Else
                            calculator3.chiffre5.Text = chiffre1b
                            calculator3.chiffre6.Text = chiffre4h
                        End If

                        calculator3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculator3.chiffre5.Text = chiffre4h
                            calculator3.chiffre6.Text = chiffre1b
                        Else
                            calculator3.chiffre5.Text = chiffre1b
                            calculator3.chiffre6.Text = chiffre4h
                        End If
                        calculator3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculator3.chiffre5.Text = chiffre4h
                            calculator3.chiffre6.Text = chiffre1b
                        Else
                            calculator3.chiffre5.Text = chiffre1b
                            calculator3.chiffre6.Text = chiffre4h
                        End If

                        calculator3.signe3.Text = ":"
                    End If


                End If
                ' The / filling and the chiffremultiple labels follow the first window's rules,
                ' driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculator3.chiffre3.Text = "/"
                    calculator3.chiffre4.Text = "/"
                    calculator3.resultat2.Text = "/"
                    calculator3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculator3.chiffre5.Text = "/"
                    calculator3.chiffre6.Text = "/"
                    calculator3.resultat3.Text = "/"
                    calculator3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculator3.total.Text = "/"
                    calculator3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculator3.m1.Text = nombrechiffre & " x"
                    calculator3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculator3.m3.Text = nombrechiffre & " x"
                        calculator3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculator3.m5.Text = nombrechiffre & " x"
                        calculator3.m6.Text = nombrechiffre & " x"
                    End If

                End If  'chiffremultiple
            End If 'trg3

        End If 'trg1=0

        ' Counts each successful placement. compteurtriangle is a field that this handler never
        ' resets, so compteur shows a running total across releases.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt found an anchor, so the piece goes back onto triangle27_2's Top and Left.
        ' Enabled is not changed, and no window opens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_3.Top = triangle27_2.Top
            triangle27_3.Left = triangle27_2.Left
        End If

    End Sub


End Class
