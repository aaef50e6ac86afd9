' Handles the release of the draggable piece triangle20_1 on Panel1: it tries to snap the piece
' next to a piece already placed, checks that the touching sides agree, and then opens a
' calculseul form filled with arithmetic exercises built from the matched sides. Three attachment
' searches run in a fixed order (placed piece to the left, placed piece to the right, placed piece
' below), and each later search runs only when the earlier ones found nothing. The searches share
' variables declared outside this handler: the tr* flags, the chiffre* side values, couleur1 and
' couleur around calls to couleur_triangle, and chiffre around calls to chiffrage. A rejected drop
' sends the piece back to triangle20_2's position and re-enables it if it had been locked. A
' completed placement leaves it disabled and increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle20_1. At most one calculseul form opens per call:
    ''' frm needs trg1 = 1, frm1 is only reachable when trg1 = 0, and frm2 only when trg1 and trg2
    ''' are both 0. Every early Exit Sub below skips the counter update at the end, so a rejected
    ''' drop never counts.
    ''' </summary>
    Private Sub triangle20_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_1.MouseUpEvent

        ' One form variable per attachment search. Since the searches exclude each other, only one
        ' of them is ever assigned in a given call.
        Dim frm As calculseul
        Dim frm1 As calculseul
        Dim frm2 As calculseul

        ' A right-button release hides this piece and shows triangle20_2 in front. The placement
        ' search below does not run after the swap.
        If e.button = 2 Then
            triangle20_1.Visible = False
            triangle20_2.Visible = True
            triangle20_2.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. Any other code except 2 leaves _mouseDown
        ' unchanged and still runs the placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags live outside the handler and keep their values between releases. Clearing
        ' them here stops a previous placement's flag from opening a form or bumping the counter
        ' for this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '----------------------------------------recherche quel triangle est choisi (apres drop)--------------------------------

        chiffre1g = 1
        ' Fixed side values of the moving piece. The forms pair chiffre1g with a neighbour's
        ' chiffre2d or chiffre3d, chiffre1d with chiffre2g or chiffre3g, and chiffre1b with
        ' chiffre2h or chiffre4h.
        chiffre1d = 7
        chiffre1b = 7

        ' First search: triangle20_1 sits to the right of a placed piece. Candidate names are
        ' triangle1_2 through triangle61_6 with even suffixes only (183 names). For each name the
        ' whole Panel1.Controls collection is scanned to find the control with that name, so the
        ' cost grows with names times controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked pieces count, and only those whose Top lies more than one
                        ' triangle1_1 height above socle1's Top. The follow-up neighbour scans
                        ' further down do not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character prefix "triangle". For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call and is expected to reflect
                            ' couleur1 for the current candidate. It is computed for every
                            ' candidate, even those outside the distance window.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels on both axes of the point (ctrl.Left
                            ' + 30, ctrl.Top). Example: ctrl at Top 100, Left 200 and the piece at
                            ' Top 105, Left 238 gives dy = 5 and dx = 238 - 230 = 8, so the piece
                            ' snaps to Top 100, Left 230.
                            If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left + 30) <= 10 And triangle20_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The candidate's side is accepted only when couleur is 2 or 4.
                                ' The loops keep going after a snap, so a later candidate within
                                ' range of the new position is tested against that position.
                                If couleur = 2 Or couleur = 4 Then       'triangle de droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap checks below use plain equality. Disabling the piece
                                    ' marks it as placed, like the other locked pieces.
                                    triangle20_1.Top = ctrl.Top
                                    triangle20_1.Left = ctrl.Left + 30
                                    triangle20_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Side mismatch: the piece returns to triangle20_2's position.
                                    ' It was not locked yet, so there is nothing to re-enable.
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' After a snap, looks for a locked piece exactly 30 pixels to the right at the same Top.
        ' Such a piece adds the second exercise row, using its "g" side value in chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works here because every placed piece was snapped
                                ' to whole offsets of 30 horizontally and 53 vertically.
                                If triangle20_1.Left + 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then

                                    ' Accepted only for couleur 3 or 4. Any other value undoes the
                                    ' placement even though the main match succeeded.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first rejection, the piece was already locked
                                        ' by the snap above, so it must be re-enabled here or it
                                        ' would stay unmovable.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a locked piece exactly 53 pixels below at the same Left. It must have couleur
        ' 1 or 4 for its "h" side, and it supplies chiffre4h for the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap guard over odd-suffixed names (triangle1_1 through triangle61_5). If a locked
        ' one sits at exactly the piece's Top and Left, the drop is undone. The name test is
        ' needed because triangle20_1 is odd-suffixed and was itself just disabled, so without it
        ' the piece would always match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Example: after snapping to Top 100, Left 230, a locked triangle7_3
                            ' at Top 100, Left 230 sends triangle20_1 back and re-enables it. This
                            ' guard runs even when no match was found.
                            If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                triangle20_1.Enabled = True
                                triangle20_1.Top = triangle20_2.Top
                                triangle20_1.Left = triangle20_2.Left
                                triangle20_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Opens the exercise form for a left-neighbour match. Timer2 is started and valide is set
        ' to "1" every time a form is opened.
        If trg1 = 1 Then

            frm = New calculseul

            frm.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the exercise type: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other
            ' value leaves the first row's fields as the new form created them.
            If operation = 1 Then
                frm.chiffre1.Text = chiffre2d
                frm.chiffre2.Text = chiffre1g
                frm.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction, the value that compares greater with > goes first. Equal values
                ' put chiffre1g first.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If

                frm.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' = 0.73 gives Int(2.46) = 2, which puts chiffre1g first. The order of
                ' multiplication operands is therefore random.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If

                frm.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands exactly like subtraction, with the greater value,
                ' as compared by >, on the left.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If

                frm.signe1.Text = ":"

            End If


            ' The second row exists only when a right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d under the same four operation
            ' rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    frm.chiffre3.Text = chiffre3g
                    frm.chiffre4.Text = chiffre1d
                    frm.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If

                    frm.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If

                    frm.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If

                    frm.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, filled only when
            ' that neighbour was found.
            If trh1 = 1 Then

                If operation = 1 Then
                    frm.chiffre5.Text = chiffre4h
                    frm.chiffre6.Text = chiffre1b
                    frm.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If

                    frm.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If

                    frm.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If

                    frm.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour get "/" in every field, and their result box is disabled so
            ' it cannot be filled in.
            If trd1 = 0 Then
                frm.chiffre3.Text = "/"
                frm.chiffre4.Text = "/"
                frm.resultat2.Text = "/"
                frm.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                frm.chiffre5.Text = "/"
                frm.chiffre6.Text = "/"
                frm.resultat3.Text = "/"
                frm.resultat3.Enabled = False

            End If
            ' The total is disabled only when both extra rows are missing. With at least one extra
            ' row the total stays editable.
            If trd1 = 0 And trh1 = 0 Then
                frm.total.Text = "/"
                frm.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand gets the prefix label nombrechiffre & "
            ' x". The labels of rows marked "/" are left as the form created them.
            If chiffremultiple = 1 Then
                frm.m1.Text = nombrechiffre & " x"
                frm.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    frm.m3.Text = nombrechiffre & " x"
                    frm.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    frm.m5.Text = nombrechiffre & " x"
                    frm.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second search, reached only when no left neighbour matched: triangle20_1 sits to the
        ' left of a placed piece. It uses the same candidate names and height filter as the first
        ' search.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The target point is now (ctrl.Left - 30, ctrl.Top), with the
                                ' same 10-pixel window. Example: ctrl at Left 200, Top 100 and the
                                ' piece at Left 165, Top 96 gives dx = 165 - 170 = -5 and dy = -4,
                                ' so it snaps to Left 170, Top 100.
                                If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left - 30) <= 10 And triangle20_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' This side is accepted for couleur 3 or 4, and its value is
                                    ' taken from chiffreg after chiffrage. gauche is set to 1 only
                                    ' on this path.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_1.Top = ctrl.Top
                                        triangle20_1.Left = ctrl.Left - 30
                                        triangle20_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The piece is not locked yet at this point, so the
                                        ' rejection only moves it back.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Looks for a locked piece exactly 30 pixels to the left of the snapped position,
            ' which is the side away from the matched piece. It must have couleur 2 or 4 for its
            ' "d" side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was locked by the snap, so the rejection
                                            ' re-enables it as well as moving it back.
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in the first search: Top + 53 at the same
            ' Left, couleur 1 or 4, result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in the first search, applied after this search's snap. It
            ' also runs when nothing matched, since it sits outside the trg2 test.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The form for a right-neighbour match. Row one pairs the neighbour's chiffre2g with
            ' this piece's chiffre1d.
            If trg2 = 1 Then

                frm1 = New calculseul

                frm1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    frm1.chiffre1.Text = chiffre2g
                    frm1.chiffre2.Text = chiffre1d
                    frm1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d
                    Else
                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g
                    End If

                    frm1.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d
                    Else
                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g
                    End If

                    frm1.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d
                    Else
                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g
                    End If

                    frm1.signe1.Text = ":"

                End If

                ' Row two pairs the far-side neighbour's chiffre3d with chiffre1g, following the
                ' same ordering rules per operation.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm1.chiffre3.Text = chiffre3d
                        frm1.chiffre4.Text = chiffre1g
                        frm1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else
                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d
                        End If

                        frm1.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else
                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d
                        End If

                        frm1.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else
                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d
                        End If

                        frm1.signe2.Text = ":"
                    End If
                End If
                ' Row three uses chiffre4h and chiffre1b, just as in the first form.
                If trh2 = 1 Then

                    If operation = 1 Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                        frm1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h
                        End If

                        frm1.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h
                        End If

                        frm1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h
                        End If

                        frm1.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are marked and disabled the same way as in the first form.
                If trd2 = 0 Then
                    frm1.chiffre3.Text = "/"
                    frm1.chiffre4.Text = "/"
                    frm1.resultat2.Text = "/"
                    frm1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    frm1.chiffre5.Text = "/"
                    frm1.chiffre6.Text = "/"
                    frm1.resultat3.Text = "/"
                    frm1.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm1.total.Text = "/"
                    frm1.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule: rows one and two always, rows three to
                ' six only for neighbours actually found.
                If chiffremultiple = 1 Then
                    frm1.m1.Text = nombrechiffre & " x"
                    frm1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        frm1.m3.Text = nombrechiffre & " x"
                        frm1.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        frm1.m5.Text = nombrechiffre & " x"
                        frm1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third search, reached only when neither side search matched: triangle20_1 sits above a
        ' placed piece.
        If trg1 = 0 And trg2 = 0 Then 'haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Accepts when the piece's Top is within 10 pixels of ctrl.Top -
                                ' 53 and its Left within 10 pixels of ctrl.Left. Example: ctrl.Top
                                ' 200 and the piece at Top 150 gives 150 - 200 + 53 = 3, so the
                                ' piece snaps to Top 147.
                                If triangle20_1.Top - ctrl.Top + 53 <= 10 And triangle20_1.Top - ctrl.Top + 53 >= -10 And triangle20_1.Left - ctrl.Left <= 10 And triangle20_1.Left - ctrl.Left >= -10 Then

                                    ' The placed piece's "h" side must have couleur 1 or 4. Its
                                    ' value is taken from chiffreh into chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle20_1.Top = ctrl.Top - 53
                                        triangle20_1.Left = ctrl.Left
                                        triangle20_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The piece is not yet locked here, so the rejection only
                                        ' moves it back to triangle20_2's position.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above the lower piece, looks for a locked piece exactly 30 pixels to
            ' the left with couleur 2 or 4 for its "d" side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' The piece was locked by the snap, so it is
                                            ' re-enabled as it returns.
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Also looks for a locked piece exactly 30 pixels to the right at the same Top, tested
            ' with couleur 3 or 4. A mismatch undoes the whole placement.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_1.Left + 30 = ctrl3.Left And triangle20_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in the other two searches. It runs whether or not the
            ' upward snap happened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The form for a lower-neighbour match. Row one pairs chiffre2h with chiffre1b.
            If trg3 = 1 Then

                frm2 = New calculseul

                frm2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    frm2.chiffre1.Text = chiffre2h
                    frm2.chiffre2.Text = chiffre1b
                    frm2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If

                    frm2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If

                    frm2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If

                    frm2.signe1.Text = ":"

                End If

                ' Row two pairs chiffre3d with chiffre1g when trd3 is 1.
                If trd3 = 1 Then

                    If operation = 1 Then
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If

                        frm2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If

                        frm2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If

                        frm2.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1. This handler clears trh3 at the start
                ' and never sets it again.
                If trh3 = 1 Then

                    If operation = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If

                        frm2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If

                        frm2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If

                        frm2.signe3.Text = ":"
                    End If
                End If


                ' Rows without data are marked "/" and their result boxes disabled, as in the
                ' other forms.
                If trd3 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' Multiplier labels for this form follow the same rule as for frm and frm1.
                If chiffremultiple = 1 Then
                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' At most one of the three flags can be 1, because each later search requires the earlier
        ' flags to be 0. So one release adds at most 1, and only when no rejection exited earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No search matched, for example when the piece is dropped far from every placed piece.
        ' The piece returns to triangle20_2's position and, never having been locked, stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_1.Top = triangle20_2.Top
            triangle20_1.Left = triangle20_2.Left
        End If

    End Sub
End Class
