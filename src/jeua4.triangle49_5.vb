' Handles the mouse release on the draggable triangle49_5 inside Panel1. It tries to snap the
' piece beside or above a disabled triangle already on the board and checks the colour codes of
' the touching sides, then either locks the piece in place or sends it back to triangle49_2's
' position. Three placements are tried in order (right of a target, left of it, then above it),
' and each later one runs only when the earlier ones found nothing. After a placement it looks for
' further matching neighbours, undoes the drop if an odd-suffixed placed triangle already sits on
' the same spot, and opens a new calculseul form filled with up to three operand pairs and the
' sign chosen by operation. The shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreh carry values to and from couleur_triangle and chiffrage, so
' each call must follow the assignment of its input name.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs once per button release on triangle49_5. A right-button code of 2 swaps the piece for
    ''' triangle49_6, and a code of 1 clears _mouseDown. Any other code skips that reset but still
    ''' runs all the placement checks below against the piece's current position.
    ''' </summary>
    Private Sub triangle49_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_5.MouseUpEvent
        ' The right button shows triangle49_6 in its place. The rest of the handler does not run for
        ' triangle49_5.
        If e.button = 2 Then triangle49_5.Visible = False : triangle49_6.Visible = True : triangle49_6.BringToFront() : Exit Sub

        If e.button = 1 Then _mouseDown = False
        ' The nine flags are reset on every release so that a placement found on an earlier drop
        ' cannot carry into this one. The three triples belong to the three placement cases tried
        ' below: the first flag of each triple marks the snap, and the other two record matching
        ' neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values this piece contributes to the sums. chiffre1g is paired with a target's 'd'
        ' value (chiffre2d, chiffre3d), chiffre1d with a 'g' value (chiffre2g, chiffre3g), and
        ' chiffre1b with an 'h' value (chiffre2h, chiffre4h).
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 2

        'verifie si le triangle49_5 est bien remis sur le rectangle1_1 et sur aucun autre rectangle, dans le cas ou un triangle a deja ete sur le rectangle
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are scanned here, which with 61 rows gives 183
            ' candidate names. For each name the whole Panel1.Controls collection is walked to
            ' find the control carrying it.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled and its top lies more than one
                        ' triangle1_1 height above socle1's top. For example, with socle1.Top =
                        ' 500 and a height of 53, only tops below 447 qualify, and any control at
                        ' or below that line is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of 'triangle', so
                            ' 'triangle12_4' yields '12_4' and couleur1 becomes 'coul12_4d'. The
                            ' length 12 simply takes the rest of the name. couleur is read after
                            ' couleur_triangle returns, so this assignment must come before the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance around the spot 30 pixels right
                            ' of the candidate. For example, a candidate at Left 200, Top 100 and
                            ' a drop at Left 236, Top 95 give differences of 6 and -5, both in
                            ' range, so the piece moves to exactly Left 230, Top 100.
                            If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left + 30) <= 10 And triangle49_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 on the candidate's 'd' side accept the
                                ' piece. Any other code inside snap range sends triangle49_5 back
                                ' to triangle49_2's position and ends the handler, so no later
                                ' candidate is tried.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred here. The scan does not stop after a match, so if
                                    ' several candidates qualify, the last one in name order
                                    ' decides chiffre2d and the final position.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle49_5.Top = ctrl.Top
                                    triangle49_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The overlap check
                                    ' further down has to exclude the piece's own name because of
                                    ' this.
                                    triangle49_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Unlike the neighbour rejections below, this path leaves
                                    ' Enabled as it was.
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'verifie le rectangle suivant pour l'operation centaine
        If trg1 = 1 Then
            ' Runs only after a successful snap. It looks for a placed triangle directly to the
            ' right, using exact equality (Left + 30, same Top), because the piece's position was
            ' just set exactly by the snap.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's 'g' side is checked. Codes 1 or 4 accept it
                                ' and store its value in chiffre3g. Any other code undoes the
                                ' snap, re-enables the piece and leaves, so a mismatched neighbour
                                ' voids the whole drop.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle49_5.Left + 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'vérifie les dizaines du rectangle1_3 pour la centaine
        If trg1 = 1 Then
            ' Looks for a placed triangle exactly 53 pixels below the piece at the same Left. Any
            ' colour code from 1 to 4 on its 'h' side is accepted, and only a code outside that
            ' range rejects the drop.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is also written by the second case. The h flag
                                        ' of the current case decides whether it is shown.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If




        'verifie si le triangle49_5 est bien remis sur le rectangle1_1 et sur aucun autre rectangle, dans le cas ou un triangle a deja ete sur le rectangle
        For h = 1 To 61
            ' Rejects the drop when an odd-suffixed placed triangle (suffix 1, 3 or 5) already
            ' occupies exactly the same Top and Left. This check runs whether or not the first
            ' snap succeeded.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle49_5 is itself in this odd-suffix set (row 49, suffix 5) and
                            ' was just disabled by a snap. Without the name test it would always
                            ' match itself and the drop would be undone.
                            If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                triangle49_5.Enabled = True
                                triangle49_5.Top = triangle49_2.Top
                                triangle49_5.Left = triangle49_2.Left
                                triangle49_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement, and its
            ' labels are filled after Show. The local variable is the only reference held here.
            Dim calculeuse As New calculseul
            calculeuse.Show()

            ' The first row always pairs the target's chiffre2d with the piece's chiffre1g.
            ' operation (1 to 4) decides sign and order, and any other value leaves those labels
            ' as the new form had them.
            If operation = 1 Then

                calculeuse.chiffre1.Text = chiffre2d
                calculeuse.chiffre2.Text = chiffre1g
                calculeuse.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For subtraction the larger operand goes first when > holds; for example 8 and 1
                ' show as 8 and 1, never 1 and 8. On equal values the Else branch puts chiffre1g
                ' first, which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    calculeuse.chiffre1.Text = chiffre2d
                    calculeuse.chiffre2.Text = chiffre1g

                Else
                    calculeuse.chiffre1.Text = chiffre1g
                    calculeuse.chiffre2.Text = chiffre2d
                End If

                calculeuse.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2 with equal odds; for example, Rnd = 0.7
                ' gives 2.4, then 2, so chiffre1g goes first. Randomize reseeds from the system
                ' timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculeuse.chiffre1.Text = chiffre2d
                    calculeuse.chiffre2.Text = chiffre1g

                Else
                    calculeuse.chiffre1.Text = chiffre1g
                    calculeuse.chiffre2.Text = chiffre2d

                End If

                calculeuse.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction, so the smaller value
                ' is always shown as the divisor.
                If chiffre2d > chiffre1g Then
                    calculeuse.chiffre1.Text = chiffre2d
                    calculeuse.chiffre2.Text = chiffre1g

                Else
                    calculeuse.chiffre1.Text = chiffre1g
                    calculeuse.chiffre2.Text = chiffre2d
                End If

                calculeuse.signe1.Text = ":"

            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d, following
            ' the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculeuse.chiffre3.Text = chiffre3g
                    calculeuse.chiffre4.Text = chiffre1d
                    calculeuse.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculeuse.chiffre3.Text = chiffre3g
                        calculeuse.chiffre4.Text = chiffre1d

                    Else
                        calculeuse.chiffre3.Text = chiffre1d
                        calculeuse.chiffre4.Text = chiffre3g
                    End If

                    calculeuse.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeuse.chiffre3.Text = chiffre3g
                        calculeuse.chiffre4.Text = chiffre1d

                    Else
                        calculeuse.chiffre3.Text = chiffre1d
                        calculeuse.chiffre4.Text = chiffre3g

                    End If

                    calculeuse.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculeuse.chiffre3.Text = chiffre3g
                        calculeuse.chiffre4.Text = chiffre1d

                    Else
                        calculeuse.chiffre3.Text = chiffre1d
                        calculeuse.chiffre4.Text = chiffre3g
                    End If

                    calculeuse.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculeuse.chiffre5.Text = chiffre4h
                    calculeuse.chiffre6.Text = chiffre1b
                    calculeuse.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculeuse.chiffre5.Text = chiffre4h
                        calculeuse.chiffre6.Text = chiffre1b

                    Else
                        calculeuse.chiffre5.Text = chiffre1b
                        calculeuse.chiffre6.Text = chiffre4h
                    End If

                    calculeuse.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeuse.chiffre5.Text = chiffre4h
                        calculeuse.chiffre6.Text = chiffre1b

                    Else
                        calculeuse.chiffre5.Text = chiffre1b
                        calculeuse.chiffre6.Text = chiffre4h

                    End If

                    calculeuse.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculeuse.chiffre5.Text = chiffre4h
                        calculeuse.chiffre6.Text = chiffre1b

                    Else
                        calculeuse.chiffre5.Text = chiffre1b
                        calculeuse.chiffre6.Text = chiffre4h
                    End If

                    calculeuse.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show '/' in both operands and the result, and their result
            ' box is disabled.
            If trd1 = 0 Then
                calculeuse.chiffre3.Text = "/"
                calculeuse.chiffre4.Text = "/"
                calculeuse.resultat2.Text = "/"
                calculeuse.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculeuse.chiffre5.Text = "/"
                calculeuse.chiffre6.Text = "/"
                calculeuse.resultat3.Text = "/"
                calculeuse.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when both extra rows are empty; one
            ' filled extra row keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                calculeuse.total.Text = "/"
                calculeuse.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by ' x'.
            ' m1 and m2 are always set in this branch, while m3 to m6 are set only for rows that
            ' were filled.
            If chiffremultiple = 1 Then
                calculeuse.m1.Text = nombrechiffre & " x"
                calculeuse.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculeuse.m3.Text = nombrechiffre & " x"
                    calculeuse.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculeuse.m5.Text = nombrechiffre & " x"
                    calculeuse.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Second placement case, tried only when the first found no target. The piece is snapped
        ' to the spot 30 pixels left of a placed triangle, using the same tolerance and
        ' base-height filter, and the candidate's 'g' side must carry colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a candidate at Left 200 gives a target Left of 170.
                                ' A drop at Left 163 yields 163 - 170 = -7, which is inside the
                                ' range, so the piece moves to Left 170 at the candidate's Top.
                                If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left - 30) <= 10 And triangle49_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_5.Top = ctrl.Top
                                        triangle49_5.Left = ctrl.Left - 30
                                        triangle49_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Looks 30 pixels to the left of the snapped piece for a placed triangle whose 'd'
            ' side has colour 3 or 4. Its value goes into chiffre3d for the second row, and a
            ' mismatch undoes the drop.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'vérifie les dizaines du rectangle1_3 pour la centaine
            If trg2 = 1 Then
                ' Same exact 53-pixels-below check as in the first case. It writes the shared
                ' chiffre4h field and raises trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap check as after the first case, repeated here before the form is opened.
            ' It relies on the same self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the first case, with operands matched to the left-side snap:
            ' chiffre2g against chiffre1d, then chiffre3d against chiffre1g, then chiffre4h
            ' against chiffre1b.
            If trg2 = 1 Then
                Dim calculeuse As New calculseul
                calculeuse.Show()

                If operation = 1 Then

                    calculeuse.chiffre1.Text = chiffre2g
                    calculeuse.chiffre2.Text = chiffre1d
                    calculeuse.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculeuse.chiffre1.Text = chiffre2g
                        calculeuse.chiffre2.Text = chiffre1d

                    Else
                        calculeuse.chiffre1.Text = chiffre1d
                        calculeuse.chiffre2.Text = chiffre2g
                    End If

                    calculeuse.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeuse.chiffre1.Text = chiffre2g
                        calculeuse.chiffre2.Text = chiffre1d

                    Else
                        calculeuse.chiffre1.Text = chiffre1d
                        calculeuse.chiffre2.Text = chiffre2g

                    End If

                    calculeuse.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculeuse.chiffre1.Text = chiffre2g
                        calculeuse.chiffre2.Text = chiffre1d

                    Else
                        calculeuse.chiffre1.Text = chiffre1d
                        calculeuse.chiffre2.Text = chiffre2g
                    End If

                    calculeuse.signe1.Text = ":"

                End If

                ' The second row uses the left-hand neighbour's chiffre3d with the piece's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculeuse.chiffre3.Text = chiffre3d
                        calculeuse.chiffre4.Text = chiffre1g
                        calculeuse.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d
                        End If

                        calculeuse.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d

                        End If

                        calculeuse.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d
                        End If

                        calculeuse.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calculeuse.chiffre5.Text = chiffre4h
                        calculeuse.chiffre6.Text = chiffre1b
                        calculeuse.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h
                        End If

                        calculeuse.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h

                        End If

                        calculeuse.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h
                        End If

                        calculeuse.signe3.Text = ":"
                    End If
                End If


                ' Empty rows are blanked and disabled the same way as in the first case.
                If trd2 = 0 Then
                    calculeuse.chiffre3.Text = "/"
                    calculeuse.chiffre4.Text = "/"
                    calculeuse.resultat2.Text = "/"
                    calculeuse.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculeuse.chiffre5.Text = "/"
                    calculeuse.chiffre6.Text = "/"
                    calculeuse.resultat3.Text = "/"
                    calculeuse.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculeuse.total.Text = "/"
                    calculeuse.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculeuse.m1.Text = nombrechiffre & " x"
                    calculeuse.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculeuse.m3.Text = nombrechiffre & " x"
                        calculeuse.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculeuse.m5.Text = nombrechiffre & " x"
                        calculeuse.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Third case, tried only when neither side snap succeeded. The piece is placed 53 pixels
        ' above a placed triangle at the same Left, and any 'h' colour from 1 to 4 on that target
        ' is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the drop against the spot 53 pixels above the
                                ' candidate. For example, a candidate at Top 300, Left 120 accepts
                                ' drops with Top from 237 to 257 and Left from 110 to 130; the
                                ' piece then moves to Top 247, Left 120.
                                If triangle49_5.Top - ctrl.Top + 53 <= 10 And triangle49_5.Top - ctrl.Top + 53 >= -10 And triangle49_5.Left - ctrl.Left <= 10 And triangle49_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle49_5.Top = ctrl.Top - 53
                                        triangle49_5.Left = ctrl.Left
                                        triangle49_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' After an upward snap, both side neighbours are checked. A triangle 30 pixels to the
            ' left must show 3 or 4 on its 'd' side, and one 30 pixels to the right must show 1 or
            ' 4 on its 'g' side. Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'vérifie les dizaines du rectangle1_3 pour la dizaine
            If trg3 = 1 Then
                ' Right-hand neighbour check for the third case. It stores chiffre3g but raises
                ' the same trd3 flag as the left-hand check above.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle49_5.Left + 30 = ctrl3.Left And triangle49_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap check for the third case. It runs before the form is built, so a piece
            ' landing on an occupied spot returns to triangle49_2's position without opening a
            ' form.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row of the third case pairs the lower target's chiffre2h with the piece's
            ' chiffre1b, using the same sign and ordering rules as the other cases.
            If trg3 = 1 Then
                Dim calculeuse As New calculseul
                calculeuse.Show()

                If operation = 1 Then

                    calculeuse.chiffre1.Text = chiffre2h
                    calculeuse.chiffre2.Text = chiffre1b
                    calculeuse.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculeuse.chiffre1.Text = chiffre2h
                        calculeuse.chiffre2.Text = chiffre1b

                    Else
                        calculeuse.chiffre1.Text = chiffre1b
                        calculeuse.chiffre2.Text = chiffre2h
                    End If

                    calculeuse.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeuse.chiffre1.Text = chiffre2h
                        calculeuse.chiffre2.Text = chiffre1b

                    Else
                        calculeuse.chiffre1.Text = chiffre1b
                        calculeuse.chiffre2.Text = chiffre2h

                    End If

                    calculeuse.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculeuse.chiffre1.Text = chiffre2h
                        calculeuse.chiffre2.Text = chiffre1b

                    Else
                        calculeuse.chiffre1.Text = chiffre1b
                        calculeuse.chiffre2.Text = chiffre2h
                    End If

                    calculeuse.signe1.Text = ":"

                End If

                ' trd3 may have been raised by either side check. The row shows chiffre3d against
                ' chiffre1g in both cases.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculeuse.chiffre3.Text = chiffre3d
                        calculeuse.chiffre4.Text = chiffre1g
                        calculeuse.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d
                        End If

                        calculeuse.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d

                        End If

                        calculeuse.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculeuse.chiffre3.Text = chiffre3d
                            calculeuse.chiffre4.Text = chiffre1g

                        Else
                            calculeuse.chiffre3.Text = chiffre1g
                            calculeuse.chiffre4.Text = chiffre3d
                        End If

                        calculeuse.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calculeuse.chiffre5.Text = chiffre4h
                        calculeuse.chiffre6.Text = chiffre1b
                        calculeuse.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h
                        End If

                        calculeuse.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h

                        End If

                        calculeuse.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculeuse.chiffre5.Text = chiffre4h
                            calculeuse.chiffre6.Text = chiffre1b

                        Else
                            calculeuse.chiffre5.Text = chiffre1b
                            calculeuse.chiffre6.Text = chiffre4h
                        End If

                        calculeuse.signe3.Text = ":"
                    End If
                End If


                ' Empty rows are blanked and disabled the same way as in the other two cases.
                If trd3 = 0 Then
                    calculeuse.chiffre3.Text = "/"
                    calculeuse.chiffre4.Text = "/"
                    calculeuse.resultat2.Text = "/"
                    calculeuse.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculeuse.chiffre5.Text = "/"
                    calculeuse.chiffre6.Text = "/"
                    calculeuse.resultat3.Text = "/"
                    calculeuse.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculeuse.total.Text = "/"
                    calculeuse.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    calculeuse.m1.Text = nombrechiffre & " x"
                    calculeuse.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculeuse.m3.Text = nombrechiffre & " x"
                        calculeuse.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculeuse.m5.Text = nombrechiffre & " x"
                        calculeuse.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' A successful snap in any case adds one to compteurtriangle and writes it to compteur.
        ' Drops rejected by a colour or overlap check have already left the handler and never
        ' reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No case found a target, so the piece goes back to triangle49_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_5.Top = triangle49_2.Top
            triangle49_5.Left = triangle49_2.Left
            Exit Sub

        End If
    End Sub

End Class
