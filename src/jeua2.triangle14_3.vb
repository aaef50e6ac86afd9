' Handles the release of triangle14_3 on Panel1. The piece is snapped next to a disabled, already
' placed piece, and its touching edges are checked through couleur after couleur_triangle has run.
' When the placement holds, a calculseul form is filled with the edge numbers. Three anchor
' positions are tried in order: 30 pixels right of a piece, 30 pixels left of it, then 53 pixels
' above it, each later one only when no earlier one matched. All state sits in fields shared with
' the form, such as the tr flags, the chiffre values, operation and compteurtriangle. A colour
' mismatch or an overlap returns the piece to triangle14_2's position and ends the handler.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle14_3 and works only from the Top and Left the piece
    ''' has at that moment, so the piece must already be where the user dropped it when this fires.
    ''' </summary>
    Private Sub triangle14_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_3.MouseUpEvent
        ' Button 2 is the right button in the ActiveX mouse convention. It swaps this piece for
        ' triangle14_4 and leaves before any placement logic, so a right click never snaps, scores
        ' or opens a form.
        If e.button = 2 Then
            triangle14_3.Visible = False
            triangle14_4.Visible = True
            triangle14_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Other button values, for example 4, fall through
        ' to the placement checks with the flag untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they keep their values from the
        ' previous release, and clearing them lets the three cases below start from nothing. In
        ' each case the trg flag records that an anchor was found, and the trd and trh flags
        ' record the extra neighbours of that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffre du new triangle
        chiffre1g = 9
        ' Together with chiffre1g just above, these are this piece's own edge numbers: 9 on its g
        ' side and 6 on both d and b. They are paired with the neighbours' numbers when the sums
        ' are built.
        chiffre1d = 6
        chiffre1b = 6

        'SI LE TRIANGLE SE TROUVE A GAUCHE'
        ' prendre les valeurs des chiffres de droite
        For a = 1 To 61
            ' Candidate anchors are only the names with an even suffix, triangle1_2 to
            ' triangle61_6, which gives 183 names. Each name triggers a full pass over
            ' Panel1.Controls, so the cost grows with both the name range and the number of
            ' controls.
            For b = 2 To 6 Step 2
                ' Names are built as text and matched against each control's Name, so a piece
                ' renamed on the form drops out of these searches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means placed: this handler disables triangle14_3 once it snaps,
                        ' and only disabled pieces count as anchors. The Top test requires the
                        ' anchor's top to lie more than one triangle1_1 height above socle1, so a
                        ' piece resting directly on socle1 is not used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle14_2 gives "14_2" and couleur1 becomes "coul14_2d"; the
                            ' length 12 only caps the slice. couleur1 is set before
                            ' couleur_triangle is called and couleur is tested after it, so this
                            ' order must stay.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and the
                            ' piece dropped at Left 135, Top 205 give 135 - 130 = 5 and 205 - 200
                            ' = 5, both in range, so the piece moves to Left 130, Top 200.
                            If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left + 30) <= 10 And triangle14_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 accept the anchor's d edge. Any other code
                                ' sends the piece back to triangle14_2's position and ends the
                                ' handler, so nothing is counted and no form opens.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1, and chiffred is
                                    ' read only after chiffrage has run.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's number for the first row of the
                                    ' form.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour checks
                                    ' below compare positions with = and no tolerance, so they
                                    ' only match against the snapped Left and Top.
                                    triangle14_3.Top = ctrl.Top
                                    triangle14_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which makes it
                                    ' eligible as an anchor for other pieces. The loop does not
                                    ' stop at the first match, so a later candidate inside the
                                    ' window of the new position can still move the piece again.
                                    triangle14_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Returning to triangle14_2's Top and Left is the common undo
                                    ' that every rejection in this handler uses.
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' prendre les valeurs des chiffres
        If trg1 = 1 Then

            ' This runs only after a snap, so the exact comparisons use the snapped position. It
            ' looks for a placed piece 30 pixels further right at the same Top and checks that
            ' piece's g entry.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, there is no height test against socle1
                            ' here, so a piece resting on socle1 still counts as a neighbour.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_3.Left + 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted for a g entry. Any other code
                                    ' undoes the whole placement, re-enables the piece and leaves,
                                    ' even though the anchor had already matched. On a match, trd1
                                    ' = 1 adds the second row to the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Same pattern for a piece 53 pixels lower at the same Left. Its h entry is checked with
        ' codes 3 and 4 accepted, and chiffre4h is the only value taken from it.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: the odd-suffix names (1, 3, 5) are searched for a placed piece at exactly
        ' the same Top and Left, and the name test excludes triangle14_3 itself, whose suffix is
        ' odd. Exit Sub here also skips the right-hand and upper cases.
        For h = 1 To 61 'prendre les valeurs des chiffres en bas
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                triangle14_3.Enabled = True
                                triangle14_3.Top = triangle14_2.Top
                                triangle14_3.Left = triangle14_2.Left
                                triangle14_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form opens only for a snap with no colour mismatch and no overlap, because each of
        ' those leaves the handler earlier.
        If trg1 = 1 Then

            'declaration et appel du formuaire '
            Dim Monouverture As New calculseul
            ' Show is modeless, so the handler goes on filling the controls of the already visible
            ' form, and each successful drop opens a separate calculseul window.
            Monouverture.Show()

            ' operation picks the sign. 1 is addition in the given order, 2 is subtraction and 4
            ' is division with the larger value first, and 3 is multiplication with the order
            ' picked at random. Any other value leaves the first row's fields as the form set
            ' them.
            If operation = 1 Then
                Monouverture.chiffre1.Text = chiffre2d
                Monouverture.chiffre2.Text = chiffre1g
                Monouverture.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference from going negative. With
                ' chiffre2d = 4 and chiffre1g = 9 the row reads 9 - 4, and equal values take the
                ' Else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    Monouverture.chiffre1.Text = chiffre2d
                    Monouverture.chiffre2.Text = chiffre1g

                Else
                    Monouverture.chiffre1.Text = chiffre1g
                    Monouverture.chiffre2.Text = chiffre2d

                End If
                Monouverture.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2 with equal odds. For example, Rnd 0.7 gives
                ' Int(2.4) = 2, and the piece's own number goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Monouverture.chiffre1.Text = chiffre2d
                    Monouverture.chiffre2.Text = chiffre1g
                Else
                    Monouverture.chiffre1.Text = chiffre1g
                    Monouverture.chiffre2.Text = chiffre2d

                End If
                Monouverture.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    Monouverture.chiffre1.Text = chiffre2d
                    Monouverture.chiffre2.Text = chiffre1g

                Else
                    Monouverture.chiffre1.Text = chiffre1g
                    Monouverture.chiffre2.Text = chiffre2d
                End If
                Monouverture.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's g number with this piece's d number
            ' (6) under the same sign rules as the first row.
            If trd1 = 1 Then


                If operation = 1 Then
                    Monouverture.chiffre3.Text = chiffre3g
                    Monouverture.chiffre4.Text = chiffre1d
                    Monouverture.signe2.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        Monouverture.chiffre3.Text = chiffre3g
                        Monouverture.chiffre4.Text = chiffre1d

                    Else
                        Monouverture.chiffre3.Text = chiffre1d
                        Monouverture.chiffre4.Text = chiffre3g
                    End If

                    Monouverture.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Monouverture.chiffre3.Text = chiffre3g
                        Monouverture.chiffre4.Text = chiffre1d
                    Else
                        Monouverture.chiffre3.Text = chiffre1d
                        Monouverture.chiffre4.Text = chiffre3g
                    End If
                    Monouverture.signe2.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        Monouverture.chiffre3.Text = chiffre3g
                        Monouverture.chiffre4.Text = chiffre1d

                    Else
                        Monouverture.chiffre3.Text = chiffre1d
                        Monouverture.chiffre4.Text = chiffre3g
                    End If
                    Monouverture.signe2.Text = ":"

                End If

            End If

            ' The third row pairs the lower neighbour's number with chiffre1b (6) in the same way.
            If trh1 = 1 Then


                If operation = 1 Then
                    Monouverture.chiffre5.Text = chiffre4h
                    Monouverture.chiffre6.Text = chiffre1b
                    Monouverture.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        Monouverture.chiffre5.Text = chiffre4h
                        Monouverture.chiffre6.Text = chiffre1b

                    Else
                        Monouverture.chiffre5.Text = chiffre1b
                        Monouverture.chiffre6.Text = chiffre4h

                    End If
                    Monouverture.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Monouverture.chiffre5.Text = chiffre4h
                        Monouverture.chiffre6.Text = chiffre1b
                    Else
                        Monouverture.chiffre5.Text = chiffre1b
                        Monouverture.chiffre6.Text = chiffre4h
                    End If
                    Monouverture.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        Monouverture.chiffre5.Text = chiffre4h
                        Monouverture.chiffre6.Text = chiffre1b

                    Else
                        Monouverture.chiffre5.Text = chiffre1b
                        Monouverture.chiffre6.Text = chiffre4h
                    End If
                    Monouverture.signe3.Text = ":"

                End If


            End If

            ' Si pas de chiffre '
            If trd1 = 0 Then
                ' A missing neighbour fills its row with "/" and disables that row's result field.
                Monouverture.chiffre3.Text = "/"
                Monouverture.chiffre4.Text = "/"
                Monouverture.resultat2.Text = "/"
                Monouverture.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Monouverture.chiffre5.Text = "/"
                Monouverture.chiffre6.Text = "/"
                Monouverture.resultat3.Text = "/"
                Monouverture.resultat3.Enabled = False
            End If

            ' total is disabled only when neither extra row exists, that is when the form holds a
            ' single sum.
            If trd1 = 0 And trh1 = 0 Then
                Monouverture.total.Text = "/"
                Monouverture.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x", so nombrechiffre 3 shows "3 x". Rows 2 and 3 get them only if
            ' their neighbour was found.
            If chiffremultiple = 1 Then
                Monouverture.m1.Text = nombrechiffre & " x"
                Monouverture.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    Monouverture.m3.Text = nombrechiffre & " x"
                    Monouverture.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Monouverture.m5.Text = nombrechiffre & " x"
                    Monouverture.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' The next case mirrors the first with the directions swapped. The piece is placed 30
        ' pixels left of the anchor, the anchor's g entry is checked with codes 1 and 4, and the
        ' results go to trg2, trd2 and trh2.
        If trg1 = 0 Then
            'SI LE TRIANGLE SE TROUVE A DROITE'
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left - 30) <= 10 And triangle14_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_3.Top = ctrl.Top
                                        triangle14_3.Left = ctrl.Left - 30
                                        triangle14_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not cleared at
                                        ' the start of the handler, so it stays 1 once this branch
                                        ' has run.
                                        gauche = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed piece 30 pixels further left at the same Top and checks its d
            ' entry with codes 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The lower-neighbour check is the same as in the first case and writes the same
            ' chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap check as in the first case. A hit here also stops the upper case from
            ' being tried.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Monouverture2 is filled as in the first case, but the pairs are chiffre2g with
            ' chiffre1d (6), chiffre3d with chiffre1g (9), and chiffre4h with chiffre1b (6).
            If trg2 = 1 Then
                Dim Monouverture2 As New calculseul
                Monouverture2.Show()

                If operation = 1 Then
                    Monouverture2.chiffre1.Text = chiffre2g
                    Monouverture2.chiffre2.Text = chiffre1d
                    Monouverture2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre1d = 6, a chiffre2g of 8 gives 8 - 6, while a chiffre2g of 3
                    ' gives 6 - 3.
                    If chiffre2g > chiffre1d Then
                        Monouverture2.chiffre1.Text = chiffre2g
                        Monouverture2.chiffre2.Text = chiffre1d

                    Else
                        Monouverture2.chiffre1.Text = chiffre1d
                        Monouverture2.chiffre2.Text = chiffre2g

                    End If
                    Monouverture2.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Monouverture2.chiffre1.Text = chiffre2g
                        Monouverture2.chiffre2.Text = chiffre1d
                    Else
                        Monouverture2.chiffre1.Text = chiffre1d
                        Monouverture2.chiffre2.Text = chiffre2g
                    End If

                    Monouverture2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        Monouverture2.chiffre1.Text = chiffre2g
                        Monouverture2.chiffre2.Text = chiffre1d

                    Else
                        Monouverture2.chiffre1.Text = chiffre1d
                        Monouverture2.chiffre2.Text = chiffre2g

                    End If
                    Monouverture2.signe1.Text = ":"
                End If


                If trd2 = 1 Then


                    If operation = 1 Then
                        Monouverture2.chiffre3.Text = chiffre3d
                        Monouverture2.chiffre4.Text = chiffre1g
                        Monouverture2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Monouverture2.chiffre3.Text = chiffre3d
                            Monouverture2.chiffre4.Text = chiffre1g

                        Else
                            Monouverture2.chiffre3.Text = chiffre1g
                            Monouverture2.chiffre4.Text = chiffre3d

                        End If
                        Monouverture2.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Monouverture2.chiffre3.Text = chiffre3d
                            Monouverture2.chiffre4.Text = chiffre1g
                        Else
                            Monouverture2.chiffre3.Text = chiffre1g
                            Monouverture2.chiffre4.Text = chiffre3d

                        End If
                        Monouverture2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Monouverture2.chiffre3.Text = chiffre3d
                            Monouverture2.chiffre4.Text = chiffre1g


                        Else
                            Monouverture2.chiffre3.Text = chiffre1g
                            Monouverture2.chiffre4.Text = chiffre3d
                        End If
                        Monouverture2.signe2.Text = ":"

                    End If


                End If

                If trh2 = 1 Then


                    If operation = 1 Then
                        Monouverture2.chiffre5.Text = chiffre4h
                        Monouverture2.chiffre6.Text = chiffre1b
                        Monouverture2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Monouverture2.chiffre5.Text = chiffre4h
                            Monouverture2.chiffre6.Text = chiffre1b

                        Else
                            Monouverture2.chiffre5.Text = chiffre1b
                            Monouverture2.chiffre6.Text = chiffre4h

                        End If
                        Monouverture2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Monouverture2.chiffre5.Text = chiffre4h
                            Monouverture2.chiffre6.Text = chiffre1b
                        Else
                            Monouverture2.chiffre5.Text = chiffre1b
                            Monouverture2.chiffre6.Text = chiffre4h

                        End If
                        Monouverture2.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            Monouverture2.chiffre5.Text = chiffre4h
                            Monouverture2.chiffre6.Text = chiffre1b

                        Else
                            Monouverture2.chiffre5.Text = chiffre1b
                            Monouverture2.chiffre6.Text = chiffre4h

                        End If
                        Monouverture2.signe3.Text = ":"

                    End If

                End If
                ' Si pas de chiffre'
                If trd2 = 0 Then
                    Monouverture2.chiffre3.Text = "/"
                    Monouverture2.chiffre4.Text = "/"
                    Monouverture2.resultat2.Text = "/"
                    Monouverture2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Monouverture2.chiffre5.Text = "/"
                    Monouverture2.chiffre6.Text = "/"
                    Monouverture2.resultat3.Text = "/"
                    Monouverture2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Monouverture2.total.Text = "/"
                    Monouverture2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Monouverture2.m1.Text = nombrechiffre & " x"
                    Monouverture2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        Monouverture2.m3.Text = nombrechiffre & " x"
                        Monouverture2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Monouverture2.m5.Text = nombrechiffre & " x"
                        Monouverture2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'SI LE TRIANGLE SE TROUVE EN HAUT'
        If trg1 = 0 And trg2 = 0 Then
            ' Upper case, tried only when neither side case found an anchor. The piece is matched
            ' about 53 pixels above an anchor at the same Left, and the anchor's h entry is
            ' checked with codes 3 and 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on Top = ctrl.Top - 53. With an anchor at
                                ' Top 300 and the piece at Top 250, 250 - 300 + 53 = 3, which is
                                ' inside ±10, so the piece moves to Top 247.
                                If triangle14_3.Top - ctrl.Top + 53 <= 10 And triangle14_3.Top - ctrl.Top + 53 >= -10 And triangle14_3.Left - ctrl.Left <= 10 And triangle14_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is placed 53 pixels above the anchor and Left is
                                        ' copied, so the exact checks below work from this
                                        ' position.
                                        triangle14_3.Top = ctrl.Top - 53
                                        triangle14_3.Left = ctrl.Left
                                        triangle14_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, this looks for placed pieces 30 pixels to the left (d entry, codes 2
            ' or 4) and, in the next loop, 30 pixels to the right (g entry, codes 1 or 4) at the
            ' same Top.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_3.Left + 30 = ctrl3.Left And triangle14_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' A match on the right-hand side stores its number in
                                            ' chiffre3g and also sets trd3.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Overlap check again, against the position just snapped above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Monouverture3 pairs chiffre2h with chiffre1b in the first row and chiffre3d with
            ' chiffre1g in the second, under the same sign rules.
            If trg3 = 1 Then
                Dim Monouverture3 As New calculseul
                Monouverture3.Show()

                If operation = 1 Then
                    Monouverture3.chiffre1.Text = chiffre2h
                    Monouverture3.chiffre2.Text = chiffre1b
                    Monouverture3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        Monouverture3.chiffre1.Text = chiffre2h
                        Monouverture3.chiffre2.Text = chiffre1b

                    Else
                        Monouverture3.chiffre1.Text = chiffre1b
                        Monouverture3.chiffre2.Text = chiffre2h

                    End If
                    Monouverture3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Monouverture3.chiffre1.Text = chiffre2h
                        Monouverture3.chiffre2.Text = chiffre1b
                    Else
                        Monouverture3.chiffre1.Text = chiffre1b
                        Monouverture3.chiffre2.Text = chiffre2h

                    End If

                    Monouverture3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then
                        Monouverture3.chiffre1.Text = chiffre2h
                        Monouverture3.chiffre2.Text = chiffre1b


                    Else
                        Monouverture3.chiffre1.Text = chiffre1b
                        Monouverture3.chiffre2.Text = chiffre2h

                    End If
                    Monouverture3.signe1.Text = ":"

                End If


                If trd3 = 1 Then


                    If operation = 1 Then
                        Monouverture3.chiffre3.Text = chiffre3d
                        Monouverture3.chiffre4.Text = chiffre1g
                        Monouverture3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Monouverture3.chiffre3.Text = chiffre3d
                            Monouverture3.chiffre4.Text = chiffre1g


                        Else
                            Monouverture3.chiffre3.Text = chiffre1g
                            Monouverture3.chiffre4.Text = chiffre3d

                        End If
                        Monouverture3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            Monouverture3.chiffre3.Text = chiffre3d
                            Monouverture3.chiffre4.Text = chiffre1g
                        Else
                            Monouverture3.chiffre3.Text = chiffre1g
                            Monouverture3.chiffre4.Text = chiffre3d

                        End If
                        Monouverture3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            Monouverture3.chiffre3.Text = chiffre3d
                            Monouverture3.chiffre4.Text = chiffre1g


                        Else
                            Monouverture3.chiffre3.Text = chiffre1g
                            Monouverture3.chiffre4.Text = chiffre3d

                        End If
                        Monouverture3.signe2.Text = ":"

                    End If

                End If
                If trh3 = 1 Then


                    If operation = 1 Then
                        Monouverture3.chiffre5.Text = chiffre4h
                        Monouverture3.chiffre6.Text = chiffre1b
                        Monouverture3.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Monouverture3.chiffre5.Text = chiffre4h
                            Monouverture3.chiffre6.Text = chiffre1b


                        Else
                            Monouverture3.chiffre5.Text = chiffre1b
                            Monouverture3.chiffre6.Text = chiffre4h

                        End If
                        Monouverture3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            Monouverture3.chiffre5.Text = chiffre4h
                            Monouverture3.chiffre6.Text = chiffre1b
                        Else
                            Monouverture3.chiffre5.Text = chiffre1b
                            Monouverture3.chiffre6.Text = chiffre4h

                        End If
                        Monouverture3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            Monouverture3.chiffre5.Text = chiffre4h
                            Monouverture3.chiffre6.Text = chiffre1b


                        Else
                            Monouverture3.chiffre5.Text = chiffre1b
                            Monouverture3.chiffre6.Text = chiffre4h

                        End If
                        Monouverture3.signe3.Text = ":"

                    End If

                End If
                ' Rows without a neighbour get "/" and a disabled result, and total is disabled
                ' when both extra rows are missing, as in the other cases.
                If trd3 = 0 Then
                    Monouverture3.chiffre3.Text = "/"
                    Monouverture3.chiffre4.Text = "/"
                    Monouverture3.resultat2.Text = "/"
                    Monouverture3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    Monouverture3.chiffre5.Text = "/"
                    Monouverture3.chiffre6.Text = "/"
                    Monouverture3.resultat3.Text = "/"
                    Monouverture3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Monouverture3.total.Text = "/"
                    Monouverture3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Monouverture3.m1.Text = nombrechiffre & " x"
                    Monouverture3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        Monouverture3.m3.Text = nombrechiffre & " x"
                        Monouverture3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Monouverture3.m5.Text = nombrechiffre & " x"
                        Monouverture3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later case runs only while the
        ' earlier flags are 0. Any successful snap adds one to compteurtriangle and shows it in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
        ' No anchor was found in any case, so the piece goes back to triangle14_2's position.
        ' Since no snap occurred, this handler has not disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_3.Top = triangle14_2.Top
            triangle14_3.Left = triangle14_2.Left

        End If
    End Sub


End Class
