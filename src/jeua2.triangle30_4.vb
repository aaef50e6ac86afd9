' Handles the release of a mouse button over the draggable piece triangle30_4 on Panel1. A
' right-button release swaps the piece for triangle30_5. Other releases try to snap it against a
' piece that is already placed, then build arithmetic exercises from the edges that touch. Three
' layouts are tried in order: beside a placed piece on its left, beside one on its right, then
' under one above it; once a layout snaps, the later ones are skipped. Each layout checks the
' other two sides of the snapped spot and rejects the drop on a wrong colour code or an
' overlapping piece; otherwise it opens a calculseul form pairing each neighbour's edge value with
' this piece's matching value. Neighbour data flow through shared state: a key is written to
' couleur1 or chiffre, couleur_triangle or chiffrage is called, then couleur or chiffreg, chiffred
' or chiffreb is read back.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle30_4. Apart from the controls, everything it reads and writes is
    ''' form-level state, so the result flags are zeroed before any test reads them. Only the final
    ''' block bumps the placement counter, and every early Return in between skips it.
    ''' </summary>
    Private Sub triangle30_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_4.MouseUpEvent

        ' At most one of these three forms is created per drop. Layout 2 runs only when layout 1
        ' did not snap, and layout 3 only when neither of the others did.
        Dim multiplication, multiplication2, multiplication3 As calculseul

        ' A right-button release hides this piece and shows triangle30_5 in front of the others.
        ' The placement checks below do not run for triangle30_4.
        If e.button = 2 Then
            triangle30_4.Visible = False
            triangle30_5.Visible = True
            triangle30_5.BringToFront()
            ' Returning here leaves _mouseDown and all nine trg, trd and trh flags as the previous
            ' drop left them.
            Return
        End If

        ' Only button 1 clears the drag state. Any button value other than 1 or 2 still falls
        ' through to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags record this drop's result per layout (1, 2, 3): trg is set when the main snap
        ' happened, trd and trh when the second and third sides matched. They must be zeroed here
        ' because the form-building blocks and the final counter test read them as this drop's
        ' outcome.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge values of this piece. chiffre1g is paired with a neighbour on its left,
        ' chiffre1d with a neighbour on its right, and chiffre1h with the piece 53 pixels above.
        ' Changing them changes every exercise this piece produces.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 4

        ' Layout 1: the piece is dropped to the right of a placed piece. Candidate names run from
        ' triangle1_1 to triangle61_5 with odd suffixes only. Each name is matched by walking all
        ' of Panel1.Controls, so a name that no control carries is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height guard allows a
                        ' snap only while the piece's Top is less than socle1.Top minus the height
                        ' of triangle1_1; with socle1.Top at 500 and a height of 53, Top must be
                        ' under 447.
                        If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle": for a =
                            ' 12, b = 3 the name "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur_triangle must
                            ' refresh it from couleur1. The call is made for every disabled
                            ' candidate, including ones too far away to match.
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate. With the candidate at Left 100, Top 200 and the
                            ' piece at Left 128, Top 205, the differences are 128 - 130 = -2 and
                            ' 205 - 200 = 5, so the piece snaps to Left 130, Top 200.
                            If triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left + 30) <= 10 And triangle30_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 on the candidate's "d" key are
                                ' accepted. Any other code rejects the drop as soon as a candidate
                                ' is in range.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after the call and kept in chiffre2d,
                                    ' the value that row 1 of the form pairs with chiffre1g.
                                    chiffrage()   'sub chiffrage
                                    chiffre2d = chiffred
                                    ' The exact alignment matters because the later side checks
                                    ' and the overlap check compare positions with strict
                                    ' equality.
                                    triangle30_4.Top = ctrl.Top
                                    triangle30_4.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state that the scans
                                    ' here require of a placed candidate.
                                    triangle30_4.Enabled = False
                                    ' The scan does not stop after a snap. Remaining candidates
                                    ' are compared with the new position, so another placed piece
                                    ' within 10 pixels of it can still cause a further snap or a
                                    ' rejection.
                                    trg1 = 1

                                Else
                                    ' Wrong colour: the piece goes back to triangle30_1's position
                                    ' and the handler ends, so no form opens and the counter does
                                    ' not change.
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side for layout 1: a placed odd-suffixed piece exactly 30 pixels right of the
        ' snapped spot, on the same Top. There is no tolerance here, so only a piece aligned to
        ' the same offsets counts.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the candidate is read through its "g" key, and codes 2
                                ' or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle30_4.Left + 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()  'sub chiffrage
                                        ' chiffre3g is paired later with chiffre1d in row 2 of the
                                        ' form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap: the piece returns to
                                        ' triangle30_1's spot and is enabled again so it can be
                                        ' dragged. trg1 stays 1, but the Return means nothing
                                        ' reads it.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side for layout 1: a placed piece whose Top is exactly 53 pixels smaller at the
        ' same Left. It is read through its "b" key with codes 1 or 4, and its value is paired
        ' with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then    'barrer chiffres qui viennent d'être opérés ne pas faire les opérations avec
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()  'sub couleur_triangle
                                ' For a piece snapped at Top 253, Left 130, only a candidate at
                                ' exactly Top 200, Left 130 passes this test.
                                If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' As with the right-hand side, a wrong code undoes the
                                        ' snap and re-enables the piece.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not layout 1 snapped. It scans only the even suffixes 2, 4
        ' and 6, so triangle30_4 itself is among the names (h = 30, i = 4). Because it always sits
        ' on its own position, its name has to be excluded in the test below.
        For h = 1 To 61 ' test valables seulement pour cet exemple que des triangles "verticaux" obligatoirement celui dessous
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Any other placed even-suffixed piece at exactly the same Top and
                            ' Left means the spot is taken. The drop is then undone even if every
                            ' side check passed.
                            If (triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4") Then
                                triangle30_4.Enabled = True 'permet de dissocier effectivité du triangle dessus et dessous et non interférence
                                triangle30_4.Top = triangle30_1.Top
                                triangle30_4.Left = triangle30_1.Left
                                triangle30_4.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Layout 1 snapped. Row 1 of the form (chiffre1, signe1, chiffre2) pairs the left
        ' neighbour's value chiffre2d with chiffre1g.
        If trg1 = 1 Then
            multiplication = New calculseul
            ' The form is shown first and its boxes are filled afterwards within this same call.
            multiplication.Show()

            ' operation selects the sign. 1 keeps a fixed order. 2 and 4 put whichever value
            ' compares greater first. 3 picks the order at random. Any other value leaves the
            ' row's texts as the new form has them.
            If operation = 1 Then
                multiplication.chiffre1.Text = chiffre2d
                multiplication.chiffre2.Text = chiffre1g
                multiplication.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal the Else branch runs; the row reads the same
                ' either way.
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g

                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d

                End If
                multiplication.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer, and it is called again
                ' before each random swap.
                Randomize()

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2. Rnd = 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                If mul = 1 Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d

                End If
                multiplication.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction; only the sign text
                ' differs.
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g

                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d

                End If
                multiplication.signe1.Text = ":"


            End If

            ' Row 2 is filled the same way from chiffre3g and chiffre1d, and only when the
            ' right-hand neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    multiplication.chiffre3.Text = chiffre3g
                    multiplication.chiffre4.Text = chiffre1d
                    multiplication.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d

                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g

                    End If
                    multiplication.signe2.Text = "-"
                ElseIf operation = 3 Then        'multiplication
                    ' Each row draws its own random order, so the three rows of one form need not
                    ' share the same operand order.
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                    If mul = 1 Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g

                    End If
                    multiplication.signe2.Text = "x"
                ElseIf operation = 4 Then    'division
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g
                    End If
                    multiplication.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs chiffre4b, the value of the piece above, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    multiplication.chiffre5.Text = chiffre4b
                    multiplication.chiffre6.Text = chiffre1h
                    multiplication.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h

                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b

                    End If
                    multiplication.signe3.Text = "-"
                ElseIf operation = 3 Then        'multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                    If mul = 1 Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h

                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b


                    End If
                    multiplication.signe3.Text = "x"
                ElseIf operation = 4 Then    'division
                    If chiffre4b > chiffre1h Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h

                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b


                    End If
                    multiplication.signe3.Text = ":"
                End If
            End If

            ' A side that did not match has its row blanked with "/" and its result box disabled,
            ' so that box cannot be filled in.
            If trd1 = 0 Then
                multiplication.chiffre3.Text = "/"
                multiplication.chiffre4.Text = "/"
                multiplication.resultat2.Text = "/"
                multiplication.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                multiplication.chiffre5.Text = "/"
                multiplication.chiffre6.Text = "/"
                multiplication.resultat3.Text = "/"
                multiplication.resultat3.Enabled = False
            End If

            ' With neither extra side matched, the total box is blanked and disabled as well,
            ' leaving row 1 as the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                multiplication.total.Text = "/"
                multiplication.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's prefix labels show nombrechiffre
            ' followed by " x". The labels of rows blanked above are left as they are.
            If chiffremultiple = 1 Then
                multiplication.m1.Text = nombrechiffre & " x"
                multiplication.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    multiplication.m3.Text = nombrechiffre & " x"
                    multiplication.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    multiplication.m5.Text = nombrechiffre & " x"
                    multiplication.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Layout 2, tried only when layout 1 did not snap: the piece is dropped to the left of a
        ' placed piece.
        If trg1 = 0 Then     ' les triangles à gauche de triangle30_4 doivent s'appeller triangle3_2 par exemple


            For a = 1 To 61
                For b = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height guard as in layout 1.
                            If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate, with the
                                ' same 10-pixel tolerance. A candidate at Left 100 accepts a piece
                                ' Left from 60 to 80 and snaps it to 70.
                                If triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left - 30) <= 10 And triangle30_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()    'fonction chiffrage
                                        ' chiffre2g holds the right-hand neighbour's value and is
                                        ' paired with chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle30_4.Top = ctrl.Top
                                        triangle30_4.Left = ctrl.Left - 30
                                        triangle30_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this layout, and this handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        ' As in layout 1, a wrong colour ends the handler with the
                                        ' piece back at triangle30_1's spot.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle1 à droite de triangle
            If trg2 = 1 Then
                ' Second side for layout 2: a placed piece exactly 30 pixels to the left on the
                ' same Top, with code 3 or 4 on its "d" key. Its value, chiffre3d, is paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()  'sub couleur_triangle
                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()   'sub chiffrage
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' skips the form and the counter.
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle2 en dessous gauche
            If trg2 = 1 Then
                ' Third side for layout 2 repeats layout 1's test: a piece exactly 53 pixels above
                ' at the same Left, with its value stored in the same chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then    'barrer chiffres qui viennent d'être opérés ne pas faire les opérations avec
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()   'sub couleur_triangle + obligatoire  pour que couleur soit actualisée sinon reprend valeur couleur précédente

                                    If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage() 'sub chiffrage
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as for layout 1. It runs even when layout 2 did not snap; a hit
            ' then just returns the piece early, as the final block would have done.
            For h = 1 To 61 ' test valables seulement pour cet exemple que des triangles "verticaux" obligatoirement celui dessous
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then
                                    triangle30_4.Enabled = True 'permet de dissocier effectivité du triangle dessus et dessous et non interférence
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Layout 2's form mirrors layout 1's. Its rows pair chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                multiplication2 = New calculseul
                multiplication2.Show()


                If operation = 1 Then
                    multiplication2.chiffre1.Text = chiffre2g
                    multiplication2.chiffre2.Text = chiffre1d
                    multiplication2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts whichever of chiffre2g and chiffre1d compares greater
                    ' first; on a tie chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d

                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g

                    End If
                    multiplication2.signe1.Text = "-"
                ElseIf operation = 3 Then        'multiplication
                    Randomize()

                    ' Here a result of 2 puts chiffre1d first.
                    mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                    If mul = 1 Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d
                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g

                    End If
                    multiplication2.signe1.Text = "x"

                ElseIf operation = 4 Then    'division
                    If chiffre2g > chiffre1d Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d
                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g
                    End If
                    multiplication2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the piece 30 pixels to the left matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        multiplication2.chiffre3.Text = chiffre3d
                        multiplication2.chiffre4.Text = chiffre1g
                        multiplication2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g

                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d

                        End If
                        multiplication2.signe2.Text = "-"
                    ElseIf operation = 3 Then      'multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                        If mul = 1 Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g

                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d


                        End If
                        multiplication2.signe2.Text = "x"
                    ElseIf operation = 4 Then    'division
                        If chiffre3d > chiffre1g Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g
                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d
                        End If
                        multiplication2.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled only when the piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        multiplication2.chiffre5.Text = chiffre4b
                        multiplication2.chiffre6.Text = chiffre1h
                        multiplication2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h

                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b

                        End If
                        multiplication2.signe3.Text = "-"
                    ElseIf operation = 3 Then        'multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                        If mul = 1 Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h

                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b


                        End If
                        multiplication2.signe3.Text = "x"
                    ElseIf operation = 4 Then    'division
                        If chiffre4b > chiffre1h Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h

                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b


                        End If
                        multiplication2.signe3.Text = ":"

                    End If
                End If

                ' Rows without a matching neighbour are blanked and their result boxes disabled,
                ' as in layout 1.
                If trd2 = 0 Then
                    multiplication2.chiffre3.Text = "/"
                    multiplication2.chiffre4.Text = "/"
                    multiplication2.resultat2.Text = "/"
                    multiplication2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    multiplication2.chiffre5.Text = "/"
                    multiplication2.chiffre6.Text = "/"
                    multiplication2.resultat3.Text = "/"
                    multiplication2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    multiplication2.total.Text = "/"
                    multiplication2.total.Enabled = False
                End If

                ' The prefix labels follow the same rule as in layout 1, keyed to trd2 and trh2.
                If chiffremultiple = 1 Then
                    multiplication2.m1.Text = nombrechiffre & " x"
                    multiplication2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        multiplication2.m3.Text = nombrechiffre & " x"
                        multiplication2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        multiplication2.m5.Text = nombrechiffre & " x"
                        multiplication2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Layout 3, tried only when neither horizontal layout snapped: the piece is dropped under
        ' a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The spot is 53 pixels below the candidate at the same Left,
                                ' within 10 pixels. A candidate at Top 200, Left 100 and the piece
                                ' at Top 258, Left 96 give 258 - 200 - 53 = 5 and 96 - 100 = -4,
                                ' so the piece snaps to Top 253, Left 100.
                                If triangle30_4.Top - ctrl.Top - 53 <= 10 And triangle30_4.Top - ctrl.Top - 53 >= -10 And triangle30_4.Left - (ctrl.Left) <= 10 And triangle30_4.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()    'fonction chiffrage
                                        ' chiffre2b, read through the candidate's "b" key, is
                                        ' paired with chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        triangle30_4.Top = ctrl.Top + 53
                                        triangle30_4.Left = ctrl.Left
                                        triangle30_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong colour on the piece above ends the handler with
                                        ' the piece back at triangle30_1's spot.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side for layout 3: a placed piece exactly 30 pixels to the left, as in layout
            ' 2, giving chiffre3d for pairing with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()  'sub couleur_triangle
                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()   'sub chiffrage
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle à gauche de triangle
            If trg3 = 1 Then
                ' Third side for layout 3: a placed piece exactly 30 pixels to the right, read
                ' through its "g" key into chiffre4g and paired with chiffre1d. The match is
                ' recorded in trh3, so row 3 of this layout holds a side-by-side pair.
                For f = 1 To 61
                    For g = 1 To 5 Step 2 ' test valable car triangles horizontaux obligatoirement celui de gauche 2) droite


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_4.Left + 30 = ctrl3.Left And triangle30_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()  'sub chiffrage
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check against placed even-suffixed pieces sitting exactly on this
            ' piece's spot.
            For h = 1 To 61 ' test valables seulement pour cet exemple que des triangles "verticaux" obligatoirement celui dessous
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then
                                    triangle30_4.Enabled = True 'permet de dissocier effectivité du triangle dessus et dessous et non interférence
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Layout 3's form pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                multiplication3 = New calculseul
                multiplication3.Show()

                If operation = 1 Then
                    multiplication3.chiffre1.Text = chiffre2b
                    multiplication3.chiffre2.Text = chiffre1h
                    multiplication3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts whichever of chiffre2b and chiffre1h compares greater
                    ' first.
                    If chiffre2b > chiffre1h Then
                        multiplication3.chiffre1.Text = chiffre2b
                        multiplication3.chiffre2.Text = chiffre1h

                    Else
                        multiplication3.chiffre1.Text = chiffre1h
                        multiplication3.chiffre2.Text = chiffre2b

                    End If
                    multiplication3.signe1.Text = "-"
                ElseIf operation = 3 Then        'multiplication
                    Randomize()

                    mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                    If mul = 1 Then
                        multiplication3.chiffre1.Text = chiffre2b
                        multiplication3.chiffre2.Text = chiffre1h
                    Else
                        multiplication3.chiffre1.Text = chiffre1h
                        multiplication3.chiffre2.Text = chiffre2b
                    End If
                    multiplication3.signe1.Text = "x"


                ElseIf operation = 4 Then    'division
                    If chiffre2b > chiffre1h Then
                        multiplication3.chiffre1.Text = chiffre2b
                        multiplication3.chiffre2.Text = chiffre1h
                    Else
                        multiplication3.chiffre1.Text = chiffre1h
                        multiplication3.chiffre2.Text = chiffre2b
                    End If
                    multiplication3.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the piece to the left matched.
                If trd3 = 1 Then

                    If operation = 1 Then
                        multiplication3.chiffre3.Text = chiffre3d
                        multiplication3.chiffre4.Text = chiffre1g
                        multiplication3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication3.chiffre3.Text = chiffre3d
                            multiplication3.chiffre4.Text = chiffre1g

                        Else
                            multiplication3.chiffre3.Text = chiffre1g
                            multiplication3.chiffre4.Text = chiffre3d

                        End If
                        multiplication3.signe2.Text = "-"
                    ElseIf operation = 3 Then        'multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                        If mul = 1 Then
                            multiplication3.chiffre3.Text = chiffre3d
                            multiplication3.chiffre4.Text = chiffre1g
                        Else
                            multiplication3.chiffre3.Text = chiffre1g
                            multiplication3.chiffre4.Text = chiffre3d


                        End If
                        multiplication3.signe2.Text = "x"
                    ElseIf operation = 4 Then    'division
                        If chiffre3d > chiffre1g Then
                            multiplication3.chiffre3.Text = chiffre3d
                            multiplication3.chiffre4.Text = chiffre1g
                        Else
                            multiplication3.chiffre3.Text = chiffre1g
                            multiplication3.chiffre4.Text = chiffre3d

                        End If
                        multiplication3.signe2.Text = ":"
                    End If


                End If


                ' Row 3 is filled only when the piece to the right matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        multiplication3.chiffre5.Text = chiffre4g
                        multiplication3.chiffre6.Text = chiffre1d
                        multiplication3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            multiplication3.chiffre5.Text = chiffre4g
                            multiplication3.chiffre6.Text = chiffre1d

                        Else
                            multiplication3.chiffre5.Text = chiffre1d
                            multiplication3.chiffre6.Text = chiffre4g

                        End If
                        multiplication3.signe3.Text = "-"
                    ElseIf operation = 3 Then        'multiplication
                        Randomize()

                        mul = Int(2 * Rnd() + 1) ' donne multiplication à gauche (1) ou à droite (2)
                        If mul = 1 Then
                            multiplication3.chiffre5.Text = chiffre4g
                            multiplication3.chiffre6.Text = chiffre1d

                        Else
                            multiplication3.chiffre5.Text = chiffre1d
                            multiplication3.chiffre6.Text = chiffre4g


                        End If
                        multiplication3.signe3.Text = "x"
                    ElseIf operation = 4 Then    'division
                        If chiffre4g > chiffre1d Then
                            multiplication3.chiffre5.Text = chiffre4g
                            multiplication3.chiffre6.Text = chiffre1d

                        Else
                            multiplication3.chiffre5.Text = chiffre1d
                            multiplication3.chiffre6.Text = chiffre4g


                        End If
                        multiplication3.signe3.Text = ":"
                    End If
                End If


                ' Rows without a match are blanked and disabled, as in the other layouts.
                If trd3 = 0 Then
                    multiplication3.chiffre3.Text = "/"
                    multiplication3.chiffre4.Text = "/"
                    multiplication3.resultat2.Text = "/"
                    multiplication3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    multiplication3.chiffre5.Text = "/"
                    multiplication3.chiffre6.Text = "/"
                    multiplication3.resultat3.Text = "/"
                    multiplication3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    multiplication3.total.Text = "/"
                    multiplication3.total.Enabled = False
                End If

                ' Prefix labels follow the same rule as in the other layouts, keyed to trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    multiplication3.m1.Text = nombrechiffre & " x"
                    multiplication3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        multiplication3.m3.Text = nombrechiffre & " x"
                        multiplication3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        multiplication3.m5.Text = nombrechiffre & " x"
                        multiplication3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No layout snapped, so the drop landed near no suitable placed piece, and the piece goes
        ' back to triangle30_1's spot. Rejections inside the layouts have already returned before
        ' this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_4.Top = triangle30_1.Top
            triangle30_4.Left = triangle30_1.Left
        End If

        ' Only one trg flag can be 1 here, since each later layout requires the earlier ones to
        ' have failed. Each accepted drop therefore adds exactly one to compteurtriangle, which is
        ' then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
