' Decides where the triangle42_5 piece lands when the mouse is released over it, and opens an
' arithmetic exercise built from the pieces it touches. A right-button release swaps the piece for
' triangle42_6 instead. Otherwise up to three placement attempts run in turn: 30 pixels right of a
' placed piece, 30 pixels left of one, or 53 pixels above one. Each attempt snaps the piece, then
' checks the colour code of every touching neighbour through couleur_triangle and reads its number
' through chiffrage; both work on class-level fields that are set just before each call. A refused
' colour code, or an exact overlap with another placed piece, sends the piece back to
' triangle42_2's position and ends the handler. A successful snap fills a new calculseul window,
' pairing each neighbour's number with this piece's fixed 7, 7 or 3, and raises the placed-piece
' counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle42_5 and returns nothing. Its outcome is the
    ''' piece's final Left, Top and Enabled state, the flags trg1 to trh3, the chiffre fields, any
    ''' calculseul window it opens, and the counter. A piece counts as placed when Enabled is False.
    ''' Every search below relies on that: only disabled controls are treated as already on the
    ''' board, and a successful snap disables this piece.
    ''' </summary>
    Private Sub triangle42_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_5.MouseUpEvent
        ' A button value of 2 means the right button. triangle42_6 becomes the visible piece and
        ' is brought to the front. The handler ends before any flag reset or placement check runs.
        If e.button = 2 Then
            triangle42_5.Visible = False : triangle42_6.Visible = True : triangle42_6.BringToFront() 'rotation du triangle
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. Any other button value except 2 still goes on to the
        ' placement checks below, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' On hérite des résultats pas encore totalisés ( qui n'ont pas été placés sur leur emplacement) .
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The nine flags are not declared in this handler, so they are cleared here before each
        ' drop. trg1, trg2 and trg3 record which attempt snapped the piece. The trd and trh flags
        ' record which further neighbours were found for it. chiffre1g and chiffre1d (both 7) and
        ' chiffre1b (3) are this piece's fixed numbers. Each one is later paired with a
        ' neighbour's number in the exercise window.
        chiffre1g = 7 : chiffre1d = 7 : chiffre1b = 3
        'Pour le premier triangle ( le plus en haut d'abord )
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A control qualifies only if its name matches, it is disabled (already
                    ' placed), and its Top lies above socle1.Top minus triangle1_1's height.
                    ' Pieces lower than that line are never used as the anchor for a snap.
                    If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the eight letters of "triangle", so
                        ' triangle42_2 gives "coul42_2d". The length 12 is only an upper bound,
                        ' and the whole rest of the name is kept. couleur_triangle runs right
                        ' after and couleur is read back, so couleur1 must be set before the call.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' This is a tolerance window. The piece snaps when its Top is within 10
                        ' pixels of the placed piece's Top, and its Left is within 10 pixels of
                        ' that piece's Left + 30. Example: a placed piece at Left 100, Top 200,
                        ' dropped onto at Left 137, Top 195, gives differences 7 and -5 and is
                        ' accepted. A drop at Left 141 gives 11 and is not.
                        If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left + 30) <= 10 And triangle42_5.Left - (ctrl.Left + 30) >= -10 Then ' mieux que juste contre, joue encore si jamais spa parfaitement aligné


                            ' On this side only colour codes 2 and 4 are accepted. Any other code
                            ' rejects the drop outright, even when another placed piece elsewhere
                            ' would have matched.
                            If couleur = 2 Or couleur = 4 Then



                                chiffre = "coul" & Mid(triangle, 9, 12) & "d" ' si le chiffre qui est fonction de couleur modifie la valeur de couleur1 alors ça annule tout
                                ' chiffrage works from chiffre, and its result is read from
                                ' chiffred straight after the call. The order set chiffre, call
                                ' chiffrage, read the result must be kept here and in every search
                                ' below.
                                chiffrage()


                                ' chiffre2d is the neighbour's number. In the window it is paired
                                ' with chiffre1g (7).
                                chiffre2d = chiffred

                                ' The snap puts the piece exactly 30 pixels right of the
                                ' neighbour, on the same Top. The later neighbour checks use exact
                                ' equality, so they depend on these exact coordinates. Disabling
                                ' the piece marks it as placed.
                                triangle42_5.Top = ctrl.Top : triangle42_5.Left = ctrl.Left + 30
                                triangle42_5.Enabled = False
                                trg1 = 1
                            Else
                                ' A nearby piece with a refused colour code sends this piece back
                                ' to where triangle42_2 sits and ends the handler. No window opens
                                ' and the counter does not change.
                                triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This search runs only after a snap. It needs a placed piece exactly 30 pixels further
        ' right, on the same Top, with no tolerance. That works because both pieces were snapped
        ' to exact positions.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                            ' This time the neighbour's "g" code is looked up, on the side facing
                            ' this piece.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If triangle42_5.Left + 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                ' Here codes 1 and 4 are accepted. chiffre3g is later paired with
                                ' chiffre1d (7).
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg

                                    trd1 = 1
                                Else
                                    ' A refusal undoes the snap. The piece returns to
                                    ' triangle42_2's position and is enabled again, so it can be
                                    ' dragged anew and is no longer treated as placed.
                                    triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' The third search looks for a placed piece exactly 53 pixels below the snapped piece, at
        ' the same Left, and reads its "h" code.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()
                            If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then
                                ' Any of the codes 1 to 4 is accepted below the piece. chiffre4h
                                ' is later paired with chiffre1b (3).
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh1 = 1
                                Else
                                    ' As with the other refusals, the snap is undone and the
                                    ' handler ends before any window is built.
                                    triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check. Odd suffixes 1, 3 and 5 are scanned, which include
        ' triangle42_5 itself, hence the name exclusion. If another placed piece sits at exactly
        ' the same Top and Left, the drop is cancelled. The check runs whether or not the first
        ' attempt snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then
                        If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_5" Then


                            ' The cancel restores Enabled and the home position before exiting.
                            ' None of the flags set so far lead to a window or to the counter.
                            triangle42_5.Enabled = True : triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True : Exit Sub

                        End If


                    End If

                Next
            Next

        Next

        ' A window is built only when the first attempt snapped. Operand pairs go into chiffre1 to
        ' chiffre6, and their signs into signe1 to signe3.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each successful drop. Earlier
            ' windows are not closed here, so several can be open at once.
            Dim calculseul As New calculseul : calculseul.Show()

            ' operation picks the sign written: 1 "+", 2 "-", 3 "x", 4 ":". For 2 and 4 the
            ' greater value goes first. Example: chiffre2d = 4 with chiffre1g = 7 shows 7 - 4. On
            ' a tie the Else branch puts chiffre1g first.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g : calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g
                Else : calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int then gives 1
                ' or 2 with equal odds: 1 keeps the neighbour's number first, 2 swaps the pair.
                ' Randomize reseeds from the system timer before each draw.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g
                Else : calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g
                Else : calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second pair is filled only if the right-hand search found a neighbour. It uses
            ' the same ordering rules, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d : calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then : calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third pair is filled only if a piece was found below. It puts chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b : calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then : calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b
                    Else : calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then : calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' A pair with no neighbour shows "/" in both operands and the result. Its result box
            ' is disabled so nothing can be entered there. When both extra pairs are missing, the
            ' total box is also shown as "/" and disabled, leaving only the first pair to answer.
            If trd1 = 0 Then : calculseul.chiffre3.Text = "/" : calculseul.chiffre4.Text = "/" : calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False : End If
            If trh1 = 0 Then : calculseul.chiffre5.Text = "/" : calculseul.chiffre6.Text = "/" : calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False : End If
            If trd1 = 0 And trh1 = 0 Then : calculseul.total.Text = "/" : calculseul.total.Enabled = False : End If
            ' When chiffremultiple is 1, each operand in use gets a multiplier label:
            ' nombrechiffre followed by " x". Labels for missing pairs are left as they were.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " " & "x" : calculseul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then : calculseul.m3.Text = nombrechiffre & " " & "x" : calculseul.m4.Text = nombrechiffre & " " & "x" : End If
                If trh1 = 1 Then : calculseul.m5.Text = nombrechiffre & " " & "x" : calculseul.m6.Text = nombrechiffre & " " & "x" : End If
            End If
        End If


        ' The second attempt runs only if the first did not snap. The piece is placed 30 pixels
        ' left of a placed piece, so it reads that piece's "g" code.
        If trg1 = 0 Then
            'Pour le premier triangle ( le plus en haut d'abord )
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' This is the same ±10 tolerance, now centred on the placed piece's
                            ' Left - 30. Example: a placed piece at Left 100 gives a target of 70.
                            ' A drop at Left 64 differs by -6 and snaps to exactly 70.
                            If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left - 30) <= 10 And triangle42_5.Left - (ctrl.Left - 30) >= -10 Then ' mieux que juste contre, joue encore si jamais spa parfaitement aligné


                                ' Codes 1 and 4 are accepted on this side. chiffre2g is later
                                ' paired with chiffre1d (7).
                                If couleur = 1 Or couleur = 4 Then



                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g" ' si le chiffre qui est fonction de couleur modifie la valeur de couleur1 alors ça annule tout
                                    chiffrage()


                                    chiffre2g = chiffreg

                                    triangle42_5.Top = ctrl.Top : triangle42_5.Left = ctrl.Left - 30 : triangle42_5.Enabled = False
                                    ' gauche is set to 1 only in this attempt. trg2 drives the
                                    ' neighbour searches and the window below.
                                    trg2 = 1 : gauche = 1
                                Else
                                    ' A refused code sends the piece back to triangle42_2's
                                    ' position and ends the handler, as in the first attempt.
                                    triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This neighbour search looks exactly 30 pixels further left of the snapped piece, on
            ' the same Top, and reads that piece's "d" code.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 are accepted. chiffre3d is later paired with
                                    ' chiffre1g (7).
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd2 = 1
                                    Else
                                        ' The refusal undoes the snap and re-enables the piece
                                        ' before leaving.
                                        triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The piece below is looked for exactly 53 pixels down at the same Left. It fills the
            ' same chiffre4h field that the first attempt uses.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1
                                    Else
                                        ' A refused code below undoes the snap, as in the other
                                        ' searches.
                                        triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as after the first attempt. An exact match with
            ' another placed piece cancels the drop and restores the home position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then
                            If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_5" Then


                                triangle42_5.Enabled = True : triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True : Exit Sub

                            End If


                        End If

                    Next
                Next

            Next

            ' The window for the second attempt pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b. It uses the same sign and ordering rules as
            ' the first window.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul : calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d : calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same equal-odds draw of 1 or 2 decides which number of the product is
                    ' written first.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' For division the greater value again goes first. On a tie chiffre1d comes
                    ' first.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g : calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d : calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g : calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d : calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g : calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b : calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h : calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b : calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing pairs are shown as "/" and their boxes disabled, exactly as for the
                ' first window.
                If trd2 = 0 Then : calculseul2.chiffre3.Text = "/" : calculseul2.chiffre4.Text = "/" : calculseul2.resultat2.Text = "/" : calculseul2.resultat2.Enabled = False : End If
                If trh2 = 0 Then : calculseul2.chiffre5.Text = "/" : calculseul2.chiffre6.Text = "/" : calculseul2.resultat3.Text = "/" : calculseul2.resultat3.Enabled = False : End If
                If trd2 = 0 And trh2 = 0 Then : calculseul2.total.Text = "/" : calculseul2.total.Enabled = False : End If
                ' The multiplier labels follow the same rule. m3 to m6 are written only for pairs
                ' that were actually found.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " " & "x" : calculseul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then : calculseul2.m3.Text = nombrechiffre & " " & "x" : calculseul2.m4.Text = nombrechiffre & " " & "x" : End If
                    If trh2 = 1 Then : calculseul2.m5.Text = nombrechiffre & " " & "x" : calculseul2.m6.Text = nombrechiffre & " " & "x" : End If
                End If
            End If

        End If


        ' The third attempt runs only when neither side attempt snapped. The piece is placed above
        ' a placed piece and reads that piece's "h" code.
        If trg1 = 0 And trg2 = 0 Then
            'Pour le premier triangle ( le plus en haut d'abord )
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()
                            ' The test on Top - ctrl.Top + 53 being within ±10 means the drop's
                            ' Top is within 10 pixels of ctrl.Top - 53. Left must also be within
                            ' 10 pixels of ctrl.Left. Example: a placed piece at Top 200, Left
                            ' 100, dropped onto at Top 150, Left 104, gives 3 and 4. The piece
                            ' then snaps to Top 147, Left 100.
                            If triangle42_5.Top - ctrl.Top + 53 <= 10 And triangle42_5.Top - ctrl.Top + 53 >= -10 And triangle42_5.Left - ctrl.Left <= 10 And triangle42_5.Left - ctrl.Left >= -10 Then ' mieux que juste contre, joue encore si jamais spa parfaitement aligné


                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' si couleur1 n'existe pas ou qu'il il n'y a pas l'une des couleurs DONC on ne peut pas changer la couleur .


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h" ' si le chiffre qui est fonction de couleur modifie la valeur de couleur1 alors ça annule tout
                                    chiffrage()


                                    ' chiffre2h is the number of the piece below. In the window it
                                    ' is paired with chiffre1b (3).
                                    chiffre2h = chiffreh

                                    triangle42_5.Top = ctrl.Top - 53 : triangle42_5.Left = ctrl.Left : triangle42_5.Enabled = False
                                    trg3 = 1
                                Else
                                    ' A refused code sends the piece back to triangle42_2's
                                    ' position and ends the handler.
                                    triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This search looks for a neighbour exactly 30 pixels left of the snapped piece and
            ' reads its "d" code. Codes 2 or 4 set chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd3 = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This search looks for a neighbour exactly 30 pixels right of the snapped piece and
            ' reads its "g" code. Codes 1 or 4 set chiffre3g and the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle42_5.Left + 30 = ctrl3.Left And triangle42_5.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd3 = 1
                                    Else
                                        ' Any refusal on either side undoes the snap and
                                        ' re-enables the piece.
                                        triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap check for the third attempt. It cancels the drop if another
            ' placed piece sits exactly where this one snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then
                            If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_5" Then


                                triangle42_5.Enabled = True : triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left : triangle42_5.Enabled = True : Exit Sub

                            End If


                        End If

                    Next
                Next

            Next

            ' The window for the third attempt puts chiffre2h against chiffre1b first. When trd3
            ' is set, it puts chiffre3d against chiffre1g second.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul : calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b : calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same equal-odds draw of 1 or 2 decides whether the piece below or this
                    ' piece's own number is written first.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h : calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b : calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g : calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d : calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g : calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b : calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h : calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b : calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' The "/" filling and disabling of empty pairs work as in the other two windows.
                If trd3 = 0 Then : calculseul3.chiffre3.Text = "/" : calculseul3.chiffre4.Text = "/" : calculseul3.resultat2.Text = "/" : calculseul3.resultat2.Enabled = False : End If
                If trh3 = 0 Then : calculseul3.chiffre5.Text = "/" : calculseul3.chiffre6.Text = "/" : calculseul3.resultat3.Text = "/" : calculseul3.resultat3.Enabled = False : End If
                If trd3 = 0 And trh3 = 0 Then : calculseul3.total.Text = "/" : calculseul3.total.Enabled = False : End If
                ' The multiplier labels are written for the first pair, and for further pairs only
                ' when their flags are set.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " " & "x" : calculseul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then : calculseul3.m3.Text = nombrechiffre & " " & "x" : calculseul3.m4.Text = nombrechiffre & " " & "x" : End If
                    If trh3 = 1 Then : calculseul3.m5.Text = nombrechiffre & " " & "x" : calculseul3.m6.Text = nombrechiffre & " " & "x" : End If
                End If

            End If

        End If

        ' The counter rises by one per successful drop, however many neighbours were found.
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1 : compteur.Text = compteurtriangle
        End If
        ' When no attempt snapped, because the drop was not near any qualifying placed piece, the
        ' piece returns to triangle42_2's position. No snap in this call disabled it, so it can be
        ' dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_5.Top = triangle42_2.Top : triangle42_5.Left = triangle42_2.Left
        End If
    End Sub
End Class
