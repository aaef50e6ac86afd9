' Handles the drop of the draggable triangle42_1 piece onto a board of triangle picture controls
' in Panel1, treating disabled controls as placed pieces. The code tries three snap positions in
' turn: to the right of a placed triangle, to its left, then directly above it. Each later attempt
' runs only when the earlier ones found nothing. After a snap, the same handler looks for more
' placed neighbours by exact position. It undoes the drop if the piece lands exactly on a placed
' odd-suffixed triangle. Otherwise it fills a new calculseul form with one operand row per matched
' edge, exchanging state through shared fields such as couleur, chiffre and the trg/trd/trh flags.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle42_1. Each call ends in one of two ways. Either the
    ''' piece snaps and the calculseul form is filled and shown, or the piece is moved back to
    ''' wherever triangle42_2 currently sits.
    ''' </summary>
    Private Sub triangle42_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_1.MouseUpEvent
        ' The right button only swaps which of the two triangle42 pictures is visible, without
        ' moving either control. It returns before any placement logic, so no snap, form or
        ' counter change happens.
        If e.button = 2 Then
            triangle42_1.Visible = False
            triangle42_2.Visible = True
            triangle42_2.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag. The placement checks below run for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every drop. trg1, trg2 and trg3 record which snap attempt
        ' succeeded. The trd and trh flags with the same number record a side neighbour or a
        ' triangle below found for that attempt. The form rows and the final counter read only
        ' these fresh values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own left, right and bottom edge values. When the calculseul rows
        ' are filled, each is paired with the value read from the touching edge of a neighbour,
        ' for example chiffre1g with the placed triangle's right-edge value in the first attempt.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 7


        ' Builds the 183 names triangle1_2 through triangle61_6, using even suffixes only. Each
        ' name is compared against every control in Panel1, so the work grows with names times
        ' controls. A name with no matching control is simply passed over.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A target must be disabled, which marks a placed piece, and its Top must
                        ' lie above socle1.Top minus one triangle1_1 height. The neighbour scans
                        ' further down use no such height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of the word triangle.
                            ' For triangle42_2 this gives coul42_2d, whose final letter picks the
                            ' edge to test. The length of 12 runs past the end of the string,
                            ' which Mid allows.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and the colour
                            ' test below reads couleur. This call must therefore stay between
                            ' those two steps.
                            couleur_triangle()
                            ' The target is a 10-pixel window each way around the spot 30 pixels
                            ' right of the placed triangle. With ctrl at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195, the differences are 5 and -5. The piece
                            ' qualifies and snaps to Left 130, Top 200.
                            If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And (triangle42_1.Left - (ctrl.Left + 30) <= 10 And triangle42_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' A placed triangle inside the window whose right-edge colour is
                                ' outside 1 to 4 cancels the whole drop. The scan does not go on
                                ' to look for another target.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and its result is read back
                                    ' from chiffred, so chiffre must be set first. chiffre2d keeps
                                    ' that value for row one of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap happens inside the scan, so later iterations
                                    ' compare against the new position. Disabling the piece also
                                    ' makes it pass the overlap check's Enabled test, which is why
                                    ' that check excludes triangle42_1 by name.
                                    triangle42_1.Top = ctrl.Top
                                    triangle42_1.Left = ctrl.Left + 30
                                    triangle42_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the piece returns to triangle42_2's position.
                                    ' The handler exits before any form is created or the counter
                                    ' changes.
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next

        Next
        'calculer s'il y a d'autres triangles sous le triangle le premier chiffre de droite
        If trg1 = 1 Then
            ' This runs only after a successful first snap, so the piece already sits exactly on a
            ' grid spot. That is why exact equality is used here instead of the 10-pixel window.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left edge is examined, because it is the edge
                                ' touching this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece snapped at Left 130, Top 200 matches a placed
                                ' triangle at Left 160, Top 200 and no other position.
                                If triangle42_1.Left + 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                    ' A left edge accepts only colours 2 and 4. Any other colour
                                    ' on a touching neighbour cancels the drop.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        ' Re-enabling is needed because the first snap disabled
                                        ' the piece. Without this line a rejected piece would stay
                                        ' disabled after being sent back.
                                        triangle42_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Looks for a placed triangle directly below the snapped piece and reads its top edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Below means exactly 53 pixels lower at the same Left. A piece at
                                ' Top 200, Left 130 pairs with a triangle at Top 253, Left 130.
                                If (triangle42_1.Top + 53) = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                    ' A top edge accepts only colours 1 and 4; any other colour
                                    ' undoes the drop and re-enables the piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over the odd-suffixed names triangle1_1 to triangle61_5. It runs whatever
        ' the first attempt found, so a piece sitting exactly on another placed odd triangle is
        ' sent back even after a successful snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The guard needs exact Top and Left equality. The name test stops the
                            ' piece from matching itself, since after a snap it is disabled too.
                            If ((triangle42_1.Top = ctrl4.Top) And (triangle42_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle42_1") Then

                                triangle42_1.Enabled = True
                                triangle42_1.Top = triangle42_2.Top
                                triangle42_1.Left = triangle42_2.Left
                                triangle42_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form is created per accepted first-attempt drop. It is shown straight
        ' away, and its text fields are filled after it appears.
        If trg1 = 1 Then
            Dim calc1seuldb As New calculseul()
            calc1seuldb.Show()
            ' operation picks the sign: 1 for addition, 2 for subtraction, 3 for multiplication
            ' and 4 for division, written with a colon. With any other value the row-one operand
            ' fields are left as the form created them.
            If operation = 1 Then
                calc1seuldb.chiffre1.Text = chiffre2d
                calc1seuldb.chiffre2.Text = chiffre1g
                calc1seuldb.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' Subtraction puts the greater value first. With chiffre2d = 2 against chiffre1g =
                ' 3, row one reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    calc1seuldb.chiffre1.Text = chiffre2d
                    calc1seuldb.chiffre2.Text = chiffre1g
                Else
                    calc1seuldb.chiffre1.Text = chiffre1g
                    calc1seuldb.chiffre2.Text = chiffre2d
                End If
                calc1seuldb.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int turns it
                ' into 1 or 2 with roughly even odds. That result picks the operand order for
                ' multiplication, and Randomize reseeds the generator before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1seuldb.chiffre1.Text = chiffre2d
                    calc1seuldb.chiffre2.Text = chiffre1g
                Else
                    calc1seuldb.chiffre1.Text = chiffre1g
                    calc1seuldb.chiffre2.Text = chiffre2d
                End If
                calc1seuldb.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first, so the left operand is never the
                ' smaller one.
                If chiffre2d > chiffre1g Then
                    calc1seuldb.chiffre1.Text = chiffre2d
                    calc1seuldb.chiffre2.Text = chiffre1g
                Else
                    calc1seuldb.chiffre1.Text = chiffre1g
                    calc1seuldb.chiffre2.Text = chiffre2d
                End If
                calc1seuldb.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's left-edge value chiffre3g with this piece's
            ' right-edge value chiffre1d. It follows the same operator and ordering rules as row
            ' one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1seuldb.chiffre3.Text = chiffre3g
                    calc1seuldb.chiffre4.Text = chiffre1d
                    calc1seuldb.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1seuldb.chiffre3.Text = chiffre3g
                        calc1seuldb.chiffre4.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre3.Text = chiffre1d
                        calc1seuldb.chiffre4.Text = chiffre3g
                    End If
                    calc1seuldb.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1seuldb.chiffre3.Text = chiffre3g
                        calc1seuldb.chiffre4.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre3.Text = chiffre1d
                        calc1seuldb.chiffre4.Text = chiffre3g
                    End If
                    calc1seuldb.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1seuldb.chiffre3.Text = chiffre3g
                        calc1seuldb.chiffre4.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre3.Text = chiffre1d
                        calc1seuldb.chiffre4.Text = chiffre3g
                    End If
                    calc1seuldb.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the value below, chiffre4h, with this piece's bottom value
            ' chiffre1b, using the same rules again.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1seuldb.chiffre5.Text = chiffre4h
                    calc1seuldb.chiffre6.Text = chiffre1b
                    calc1seuldb.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1seuldb.chiffre5.Text = chiffre4h
                        calc1seuldb.chiffre6.Text = chiffre1b
                    Else
                        calc1seuldb.chiffre5.Text = chiffre1b
                        calc1seuldb.chiffre6.Text = chiffre4h
                    End If
                    calc1seuldb.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1seuldb.chiffre5.Text = chiffre4h
                        calc1seuldb.chiffre6.Text = chiffre1b
                    Else
                        calc1seuldb.chiffre5.Text = chiffre1b
                        calc1seuldb.chiffre6.Text = chiffre4h
                    End If

                    calc1seuldb.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1seuldb.chiffre5.Text = chiffre4h
                        calc1seuldb.chiffre6.Text = chiffre1b
                    Else
                        calc1seuldb.chiffre5.Text = chiffre1b
                        calc1seuldb.chiffre6.Text = chiffre4h
                    End If
                    calc1seuldb.signe3.Text = ":"
                End If
            End If
            ' A missing right neighbour fills row two with slash placeholders and disables its
            ' result box, so no answer can be typed there.
            If trd1 = 0 Then
                calc1seuldb.chiffre3.Text = "/"
                calc1seuldb.chiffre4.Text = "/"
                calc1seuldb.resultat2.Text = "/"
                calc1seuldb.resultat2.Enabled = False
            End If
            ' The same placeholder treatment applies to row three when no triangle was found
            ' below.
            If trh1 = 0 Then
                calc1seuldb.chiffre5.Text = "/"
                calc1seuldb.chiffre6.Text = "/"
                calc1seuldb.resultat3.Text = "/"
                calc1seuldb.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves row
            ' one as the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calc1seuldb.total.Text = "/"
                calc1seuldb.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by an x. Row two and row three get these labels only when their neighbour
            ' was found.
            If chiffremultiple = 1 Then
                calc1seuldb.m1.Text = nombrechiffre & " x"
                calc1seuldb.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1seuldb.m3.Text = nombrechiffre & " x"
                    calc1seuldb.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1seuldb.m5.Text = nombrechiffre & " x"
                    calc1seuldb.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If



        ' Second attempt, reached only when the first found no target: try to snap the piece to
        ' the left of a placed triangle.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the placed triangle's left edge is tested, because the
                                ' piece would touch it from the left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is 10 pixels each way around the spot 30 pixels left
                                ' of the placed triangle. With ctrl at Left 100, Top 200 and a
                                ' drop at Left 65, Top 207, the differences are -5 and 7. The
                                ' piece snaps to Left 70, Top 200.
                                If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And (triangle42_1.Left - (ctrl.Left - 30) <= 10 And triangle42_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' As in every left-edge test, only colours 2 and 4 are
                                    ' accepted, and any other colour sends the piece back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_1.Top = ctrl.Top
                                        triangle42_1.Left = ctrl.Left - 30
                                        triangle42_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' With the piece at its snapped spot, this looks for a placed triangle exactly 30
            ' pixels further left. Its right edge is read, and colours 1 to 4 are accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same test as in the first attempt for a triangle 53 pixels below at the same Left.
            ' The result goes into trh2 and reuses the shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle42_1.Top + 53) = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated because this attempt may have moved the piece onto an
            ' occupied spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle42_1.Top = ctrl4.Top) And (triangle42_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle42_1") Then

                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pairs mirror those of the first attempt. The placed triangle's left-edge value
            ' chiffre2g goes with this piece's right value chiffre1d. The left neighbour's
            ' chiffre3d goes with chiffre1g.
            If trg2 = 1 Then
                Dim calc1seuldb As New calculseul()
                calc1seuldb.Show()
                If operation = 1 Then
                    calc1seuldb.chiffre1.Text = chiffre2g
                    calc1seuldb.chiffre2.Text = chiffre1d
                    calc1seuldb.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction and division again put the greater value first. With chiffre2g =
                    ' 9 against chiffre1d = 7, the row reads 9 - 7.
                    If chiffre2g > chiffre1d Then
                        calc1seuldb.chiffre1.Text = chiffre2g
                        calc1seuldb.chiffre2.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre1.Text = chiffre1d
                        calc1seuldb.chiffre2.Text = chiffre2g
                    End If
                    calc1seuldb.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' A random draw of 1 or 2 decides the operand order for multiplication, as in
                    ' the first attempt.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1seuldb.chiffre1.Text = chiffre2g
                        calc1seuldb.chiffre2.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre1.Text = chiffre1d
                        calc1seuldb.chiffre2.Text = chiffre2g
                    End If
                    calc1seuldb.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc1seuldb.chiffre1.Text = chiffre2g
                        calc1seuldb.chiffre2.Text = chiffre1d
                    Else
                        calc1seuldb.chiffre1.Text = chiffre1d
                        calc1seuldb.chiffre2.Text = chiffre2g
                    End If
                    calc1seuldb.signe1.Text = ":"
                End If


                ' Row two is filled only when a left neighbour was found after this snap.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc1seuldb.chiffre3.Text = chiffre3d
                        calc1seuldb.chiffre4.Text = chiffre1g
                        calc1seuldb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1seuldb.chiffre3.Text = chiffre3d
                            calc1seuldb.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldb.chiffre3.Text = chiffre1g
                            calc1seuldb.chiffre4.Text = chiffre3d
                        End If
                        calc1seuldb.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1seuldb.chiffre3.Text = chiffre3d
                            calc1seuldb.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldb.chiffre3.Text = chiffre1g
                            calc1seuldb.chiffre4.Text = chiffre3d
                        End If
                        calc1seuldb.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1seuldb.chiffre3.Text = chiffre3d
                            calc1seuldb.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldb.chiffre3.Text = chiffre1g
                            calc1seuldb.chiffre4.Text = chiffre3d
                        End If
                        calc1seuldb.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs the value below with this piece's bottom value.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc1seuldb.chiffre5.Text = chiffre4h
                        calc1seuldb.chiffre6.Text = chiffre1b
                        calc1seuldb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc1seuldb.chiffre5.Text = chiffre4h
                            calc1seuldb.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldb.chiffre5.Text = chiffre1b
                            calc1seuldb.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1seuldb.chiffre5.Text = chiffre4h
                            calc1seuldb.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldb.chiffre5.Text = chiffre1b
                            calc1seuldb.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldb.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc1seuldb.chiffre5.Text = chiffre4h
                            calc1seuldb.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldb.chiffre5.Text = chiffre1b
                            calc1seuldb.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldb.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get slash placeholders and disabled result boxes, and the total is
                ' disabled only when both are missing.
                If trd2 = 0 Then
                    calc1seuldb.chiffre3.Text = "/"
                    calc1seuldb.chiffre4.Text = "/"
                    calc1seuldb.resultat2.Text = "/"
                    calc1seuldb.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc1seuldb.chiffre5.Text = "/"
                    calc1seuldb.chiffre6.Text = "/"
                    calc1seuldb.resultat3.Text = "/"
                    calc1seuldb.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc1seuldb.total.Text = "/"
                    calc1seuldb.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: rows two and three get them only
                ' when filled.
                If chiffremultiple = 1 Then
                    calc1seuldb.m1.Text = nombrechiffre & " x"
                    calc1seuldb.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1seuldb.m3.Text = nombrechiffre & " x"
                        calc1seuldb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc1seuldb.m5.Text = nombrechiffre & " x"
                        calc1seuldb.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        'calculer s'il y a d'autres triangles sous le triangle le deuxieme chiffre de gauche
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side attempt matched: snap the piece on top
            ' of a placed triangle by testing that triangle's top edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must be within 10 pixels of the spot 53 pixels above
                                ' the placed triangle, and within 10 pixels horizontally. With
                                ' ctrl at Top 300, Left 100 and a drop at Top 250, Left 104, the
                                ' tests give 250 - 300 + 53 = 3 and 4. The piece snaps to Top 247,
                                ' Left 100.
                                If triangle42_1.Top - ctrl.Top + 53 <= 10 And triangle42_1.Top - ctrl.Top + 53 >= -10 And triangle42_1.Left - ctrl.Left <= 10 And triangle42_1.Left - ctrl.Left >= -10 Then
                                    ' Top edges again accept only colours 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle42_1.Top = ctrl.Top - 53
                                        triangle42_1.Left = ctrl.Left
                                        triangle42_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' After the snap, a placed triangle exactly 30 pixels to the left has its right edge
            ' read into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A placed triangle exactly 30 pixels to the right has its left edge read into
            ' chiffre3g. Both side checks set the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_1.Left + 30 = ctrl3.Left And triangle42_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more on the position chosen by this attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle42_1.Top = ctrl4.Top) And (triangle42_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle42_1") Then
                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one of this form pairs the lower triangle's top value chiffre2h with this
            ' piece's bottom value chiffre1b.
            If trg3 = 1 Then
                Dim calc1seuldg As New calculseul()
                calc1seuldg.Show()
                If operation = 1 Then
                    calc1seuldg.chiffre1.Text = chiffre2h
                    calc1seuldg.chiffre2.Text = chiffre1b
                    calc1seuldg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater value goes first for subtraction, and also for division further
                    ' down.
                    If chiffre2h > chiffre1b Then
                        calc1seuldg.chiffre1.Text = chiffre2h
                        calc1seuldg.chiffre2.Text = chiffre1b
                    Else
                        calc1seuldg.chiffre1.Text = chiffre1b
                        calc1seuldg.chiffre2.Text = chiffre2h
                    End If
                    calc1seuldg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The operand order for multiplication comes from the same random draw of 1 or
                    ' 2.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1seuldg.chiffre1.Text = chiffre2h
                        calc1seuldg.chiffre2.Text = chiffre1b
                    Else
                        calc1seuldg.chiffre1.Text = chiffre1b
                        calc1seuldg.chiffre2.Text = chiffre2h
                    End If
                    calc1seuldg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc1seuldg.chiffre1.Text = chiffre2h
                        calc1seuldg.chiffre2.Text = chiffre1b
                    Else
                        calc1seuldg.chiffre1.Text = chiffre1b
                        calc1seuldg.chiffre2.Text = chiffre2h
                    End If
                    calc1seuldg.signe1.Text = ":"
                End If

                ' Row two pairs chiffre3d with this piece's left value chiffre1g under the usual
                ' operator rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc1seuldg.chiffre3.Text = chiffre3d
                        calc1seuldg.chiffre4.Text = chiffre1g
                        calc1seuldg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1seuldg.chiffre3.Text = chiffre3d
                            calc1seuldg.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldg.chiffre3.Text = chiffre1g
                            calc1seuldg.chiffre4.Text = chiffre3d
                        End If
                        calc1seuldg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1seuldg.chiffre3.Text = chiffre3d
                            calc1seuldg.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldg.chiffre3.Text = chiffre1g
                            calc1seuldg.chiffre4.Text = chiffre3d

                        End If
                        calc1seuldg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1seuldg.chiffre3.Text = chiffre3d
                            calc1seuldg.chiffre4.Text = chiffre1g
                        Else
                            calc1seuldg.chiffre3.Text = chiffre1g
                            calc1seuldg.chiffre4.Text = chiffre3d

                        End If
                        calc1seuldg.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs chiffre4h with chiffre1b whenever trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc1seuldg.chiffre5.Text = chiffre4h
                        calc1seuldg.chiffre6.Text = chiffre1b
                        calc1seuldg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc1seuldg.chiffre5.Text = chiffre4h
                            calc1seuldg.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldg.chiffre5.Text = chiffre1b
                            calc1seuldg.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1seuldg.chiffre5.Text = chiffre4h
                            calc1seuldg.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldg.chiffre5.Text = chiffre1b
                            calc1seuldg.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc1seuldg.chiffre5.Text = chiffre4h
                            calc1seuldg.chiffre6.Text = chiffre1b
                        Else
                            calc1seuldg.chiffre5.Text = chiffre1b
                            calc1seuldg.chiffre6.Text = chiffre4h
                        End If
                        calc1seuldg.signe3.Text = ":"

                    End If
                End If
                ' Rows with no matched neighbour get slash placeholders and disabled result boxes.
                If trd3 = 0 Then
                    calc1seuldg.chiffre3.Text = "/"
                    calc1seuldg.chiffre4.Text = "/"
                    calc1seuldg.resultat2.Text = "/"
                    calc1seuldg.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc1seuldg.chiffre5.Text = "/"
                    calc1seuldg.chiffre6.Text = "/"
                    calc1seuldg.resultat3.Text = "/"
                    calc1seuldg.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both rows two and three are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calc1seuldg.total.Text = "/"
                    calc1seuldg.total.Enabled = False
                End If
                ' The multiplier labels are added per filled row, as in the other two attempts.
                If chiffremultiple = 1 Then
                    calc1seuldg.m1.Text = nombrechiffre & " x"
                    calc1seuldg.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc1seuldg.m3.Text = nombrechiffre & " x"
                        calc1seuldg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc1seuldg.m5.Text = nombrechiffre & " x"
                        calc1seuldg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows by one per accepted drop. Every rejection path exits earlier, so
        ' rejected drops never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The integer count is assigned straight to the Text property and converted
            ' implicitly.
            compteur.Text = compteurtriangle
        End If
        ' No attempt matched, so the piece goes back to triangle42_2's position. No snap happened
        ' in this call, so its Enabled state was not changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_1.Top = triangle42_2.Top
            triangle42_1.Left = triangle42_2.Left
        End If

    End Sub
End Class
