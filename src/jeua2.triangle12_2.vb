' Handles the release of the draggable piece triangle12_2 over the pieces in Panel1. It tries to
' snap the piece beside or below an already placed piece, checks that the touching edges have
' matching colours, and then opens a calculseul form with arithmetic exercises built from the
' numbers on the touching edges. Three placements are tried in order: right of a placed piece
' (flags ending in 1), left of it (2), then below it (3), and each later one runs only when the
' earlier ones found nothing. For each placement the code looks for up to two more touching
' neighbours, undoes the drop if it lands exactly on a placed even-numbered piece, and fills one
' to three exercise rows. Disabled controls are treated as placed pieces, and the code disables
' this piece when it snaps. Shared form fields carry the state: couleur1 is set before each
' couleur_triangle call and couleur is read after it, and chiffre is set before each chiffrage
' call and chiffreg, chiffred or chiffreb is read after it.
#Region "Imports"
Imports System.Math
Imports System.Drawing.Drawing2D
Imports AxTransPicture
#End Region

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when any mouse button is released over triangle12_2. Every path ends in one of two
    ''' ways. Either the piece is snapped and disabled, or it is moved back to triangle12_1's
    ''' position. A snap can also leave a calculseul form open and raise the placed-piece counter.
    ''' </summary>
    Private Sub triangle12_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_2.MouseUpEvent
        ' The right button swaps the visible piece for triangle12_3. The checks below do not run for
        ' triangle12_2.
        If e.button = 2 Then
            ' Hiding this control and bringing triangle12_3 to the front shows the other variant
            ' in the same place. Exit Sub skips all of the placement logic below.
            triangle12_2.Visible = False
            triangle12_3.Visible = True
            triangle12_3.BringToFront()
            Exit Sub
        End If
        'Mets la variable _mouseDown a False quand le bouton gauche de la souris n'est plus enfoncé 
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' Every placement flag is reset before testing, because the later blocks are gated on
        ' these values and stale ones from a previous drop would change which branches run. trgN
        ' records that placement N snapped. trdN records that a second touching neighbour was
        ' found, and trhN a third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers this piece contributes to the exercises: chiffre1g for its left
        ' side, chiffre1d for its right side, and chiffre1h for the horizontal edge that faces a
        ' piece 53 pixels above. Each one is paired with the number on the neighbour edge it
        ' touches.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1

        ' Placement 1 looks for a placed odd-numbered piece (triangleA_B with B = 1, 3 or 5, A = 1
        ' to 61) that this piece was dropped just to the right of. A name with no matching control
        ' is simply skipped.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For example, a = 5 and b = 3 give "triangle5_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Each name is looked up by scanning every control in Panel1, and only the control
                ' with exactly that Name passes the test below.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count, since a snapped piece is disabled. The
                        ' piece must also be dropped higher than socle1's top minus one piece
                        ' height (triangle1_1.Height); below that line no snap is tried.
                        If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle5_3" becomes "coul5_3d". That is the key for the right (d)
                            ' side of the placed piece, and it must be in couleur1 before
                            ' couleur_triangle is called.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            couleur_triangle()

                            ' This is a tolerance test: the drop counts if this piece's top is
                            ' within 10 pixels of the placed piece's top, and its left is within
                            ' 10 pixels of the placed piece's left + 30. For example, with a
                            ' placed piece at Left 200, Top 100, a drop at Left 236, Top 95 gives
                            ' differences 6 and -5, so it snaps. A drop at Left 245 gives 15, so
                            ' it does not.
                            If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left + 30) <= 10 And triangle12_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Values 2 and 4 are the couleur results accepted for a right
                                ' side. If a placed piece within reach has any other value, the
                                ' whole drop is rejected.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    ' chiffre must be set before chiffrage runs, and chiffred is
                                    ' read only after it, so this order must be kept.
                                    chiffrage()

                                    ' Keeps the placed piece's right-side number, which is paired
                                    ' with chiffre1g in the first exercise row.
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact spot so that the later equality
                                    ' tests (Left ± 30, Top - 53) can match neighbours precisely.
                                    ' Disabling it marks it as placed.
                                    triangle12_2.Top = ctrl.Top

                                    triangle12_2.Left = ctrl.Left + 30

                                    triangle12_2.Enabled = False

                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the piece goes back to triangle12_1's
                                    ' position and the handler stops. Because the counter is
                                    ' updated only at the end, it is left unchanged.
                                    triangle12_2.Top = triangle12_1.Top

                                    triangle12_2.Left = triangle12_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' The second neighbour for placement 1 is a placed odd piece exactly 30 pixels further
        ' right, at the same top, touching this piece's right side.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour's left (g) side is the one facing this piece's
                                ' right side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' This is exact equality, not a tolerance, so it relies on the
                                ' snap just made.
                                If triangle12_2.Left + 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                    ' Accepted left-side colours are 3 and 4. Any other value
                                    ' undoes the snap, re-enables this piece so it can be dragged
                                    ' again, and stops.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle12_2.Top = triangle12_1.Top

                                        triangle12_2.Left = triangle12_1.Left

                                        triangle12_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' The third neighbour for placement 1 is a placed odd piece exactly 53 pixels higher, at
        ' the same left. Its bottom (b) side touches this piece's top edge, and the accepted
        ' colours are 1 and 4.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                couleur_triangle()

                                ' Pieces stacked vertically sit 53 pixels apart. Placement 3 uses
                                ' the same offset when it snaps below a piece.
                                If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()

                                        ' chiffre4b is paired with chiffre1h in the third exercise
                                        ' row.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle12_2.Top = triangle12_1.Top

                                        triangle12_2.Left = triangle12_1.Left

                                        triangle12_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not a snap happened. If a placed even-numbered piece
        ' (B = 2, 4 or 6) sits at exactly this piece's top and left, the drop is undone. The name
        ' test excludes this piece itself, which is also even-numbered and may just have been
        ' disabled.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Both coordinates must match exactly, so a near overlap is not caught
                            ' here.
                            If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then

                                triangle12_2.Enabled = True

                                triangle12_2.Top = triangle12_1.Top

                                triangle12_2.Left = triangle12_1.Left

                                triangle12_2.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Placement 1 succeeded, so a new calculseul form is opened and filled. Row 1 (chiffre1,
        ' chiffre2, signe1) is always written, and rows 2 and 3 only when trd1 or trh1 found a
        ' neighbour. The form is shown before its labels are set, and the handler does not wait
        ' for it.
        If trg1 = 1 Then

            Dim grand As New calculseul

            grand.Show()

            ' operation selects the exercise type, as the written sign shows: 1 is addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves this row's labels
            ' unchanged here.
            If operation = 1 Then

                grand.chiffre1.Text = chiffre2d

                grand.chiffre2.Text = chiffre1g

                grand.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, the operand that compares greater is put first. On a tie the
                ' Else branch puts chiffre1g first, which shows the same text.
                If chiffre2d > chiffre1g Then

                    grand.chiffre1.Text = chiffre2d

                    grand.chiffre2.Text = chiffre1g

                Else

                    grand.chiffre1.Text = chiffre1g

                    grand.chiffre2.Text = chiffre2d

                End If

                grand.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd is in [0, 1), so Int(2 * Rnd() + 1) gives 1 or 2 with equal chance; it only
                ' decides the order of the two factors. Randomize reseeds from the system timer on
                ' each call.
                Randomize()

                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    grand.chiffre1.Text = chiffre2d

                    grand.chiffre2.Text = chiffre1g

                Else

                    grand.chiffre1.Text = chiffre1g

                    grand.chiffre2.Text = chiffre2d

                End If

                grand.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands by the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then

                    grand.chiffre1.Text = chiffre2d

                    grand.chiffre2.Text = chiffre1g

                Else

                    grand.chiffre1.Text = chiffre1g

                    grand.chiffre2.Text = chiffre2d

                End If

                grand.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's left-side number with this piece's right number,
            ' using the same four operation cases as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    grand.chiffre3.Text = chiffre3g

                    grand.chiffre4.Text = chiffre1d

                    grand.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        grand.chiffre3.Text = chiffre3g

                        grand.chiffre4.Text = chiffre1d

                    Else

                        grand.chiffre3.Text = chiffre1d

                        grand.chiffre4.Text = chiffre3g

                    End If

                    grand.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        grand.chiffre3.Text = chiffre3g

                        grand.chiffre4.Text = chiffre1d

                    Else

                        grand.chiffre3.Text = chiffre1d

                        grand.chiffre4.Text = chiffre3g

                    End If

                    grand.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        grand.chiffre3.Text = chiffre3g

                        grand.chiffre4.Text = chiffre1d

                    Else

                        grand.chiffre3.Text = chiffre1d

                        grand.chiffre4.Text = chiffre3g

                    End If

                    grand.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the upper neighbour's bottom number with this piece's top number, again
            ' with the same four cases.
            If trh1 = 1 Then

                If operation = 1 Then

                    grand.chiffre5.Text = chiffre4b

                    grand.chiffre6.Text = chiffre1h

                    grand.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        grand.chiffre5.Text = chiffre4b

                        grand.chiffre6.Text = chiffre1h

                    Else

                        grand.chiffre5.Text = chiffre1h

                        grand.chiffre6.Text = chiffre4b

                    End If

                    grand.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        grand.chiffre5.Text = chiffre4b

                        grand.chiffre6.Text = chiffre1h

                    Else

                        grand.chiffre5.Text = chiffre1h

                        grand.chiffre6.Text = chiffre4b

                    End If

                    grand.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        grand.chiffre5.Text = chiffre4b

                        grand.chiffre6.Text = chiffre1h

                    Else

                        grand.chiffre5.Text = chiffre1h

                        grand.chiffre6.Text = chiffre4b

                    End If

                    grand.signe3.Text = ":"

                End If

            End If

            ' A row without a neighbour is blanked with "/", and its result box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then

                grand.chiffre3.Text = "/"

                grand.chiffre4.Text = "/"

                grand.resultat2.Text = "/"

                grand.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                grand.chiffre5.Text = "/"

                grand.chiffre6.Text = "/"

                grand.resultat3.Text = "/"

                grand.resultat3.Enabled = False

            End If

            ' When only row 1 is present, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then

                grand.total.Text = "/"

                grand.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each operand of a filled row gets a prefix label made of
            ' nombrechiffre followed by " x". For example, a nombrechiffre of 10 gives "10 x".
            ' Rows blanked above keep their m labels unchanged.
            If chiffremultiple = 1 Then

                grand.m1.Text = nombrechiffre & " x"

                grand.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    grand.m3.Text = nombrechiffre & " x"

                    grand.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    grand.m5.Text = nombrechiffre & " x"

                    grand.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Placement 2 is tried only when placement 1 found nothing. It looks for this piece
        ' dropped just left of a placed odd piece, within 10 pixels of (ctrl.Left - 30, ctrl.Top).
        ' The placed piece's left (g) side must have colour 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' For example, with a placed piece at Left 200 the target Left is
                                ' 170, so a drop with Left from 160 to 180 qualifies.
                                If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left - 30) <= 10 And triangle12_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle12_2.Top = ctrl.Top

                                        triangle12_2.Left = ctrl.Left - 30

                                        triangle12_2.Enabled = False

                                        trg2 = 1

                                        ' gauche records a left-side snap; it is not read in this
                                        ' handler.
                                        gauche = 1

                                    Else

                                        triangle12_2.Top = triangle12_1.Top

                                        triangle12_2.Left = triangle12_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' The second neighbour for placement 2 is a placed odd piece 30 pixels further left,
            ' whose right (d) side touches this piece's left side. Its colour must be 2 or 4, and
            ' its number goes to chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle12_2.Top = triangle12_1.Top

                                            triangle12_2.Left = triangle12_1.Left

                                            triangle12_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The third neighbour for placement 2 uses the same upper-neighbour test as placement
            ' 1, but sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                    couleur_triangle()

                                    If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle12_2.Top = triangle12_1.Top

                                            triangle12_2.Left = triangle12_1.Left

                                            triangle12_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap check against placed even-numbered pieces, run after
            ' placement 2's tests.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then

                                    triangle12_2.Enabled = True

                                    triangle12_2.Top = triangle12_1.Top

                                    triangle12_2.Left = triangle12_1.Left

                                    triangle12_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' The exercise form for placement 2 pairs chiffre2g with chiffre1d in row 1, chiffre3d
            ' with chiffre1g in row 2, and chiffre4b with chiffre1h in row 3. The operation cases
            ' and ordering rules are the same as for placement 1.
            If trg2 = 1 Then

                Dim grand As New calculseul

                grand.Show()

                If operation = 1 Then

                    grand.chiffre1.Text = chiffre2g

                    grand.chiffre2.Text = chiffre1d

                    grand.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        grand.chiffre1.Text = chiffre2g

                        grand.chiffre2.Text = chiffre1d

                    Else

                        grand.chiffre1.Text = chiffre1d

                        grand.chiffre2.Text = chiffre2g

                    End If

                    grand.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        grand.chiffre1.Text = chiffre2g

                        grand.chiffre2.Text = chiffre1d

                    Else

                        grand.chiffre1.Text = chiffre1d

                        grand.chiffre2.Text = chiffre2g

                    End If

                    grand.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        grand.chiffre1.Text = chiffre2g

                        grand.chiffre2.Text = chiffre1d

                    Else

                        grand.chiffre1.Text = chiffre1d

                        grand.chiffre2.Text = chiffre2g

                    End If

                    grand.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        grand.chiffre3.Text = chiffre3d

                        grand.chiffre4.Text = chiffre1g

                        grand.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        grand.chiffre5.Text = chiffre4b

                        grand.chiffre6.Text = chiffre1h

                        grand.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            grand.chiffre5.Text = chiffre4b

                            grand.chiffre6.Text = chiffre1h

                        Else

                            grand.chiffre5.Text = chiffre1h

                            grand.chiffre6.Text = chiffre4b

                        End If

                        grand.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            grand.chiffre5.Text = chiffre4b

                            grand.chiffre6.Text = chiffre1h

                        Else

                            grand.chiffre5.Text = chiffre1h

                            grand.chiffre6.Text = chiffre4b

                        End If

                        grand.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            grand.chiffre5.Text = chiffre4b

                            grand.chiffre6.Text = chiffre1h

                        Else

                            grand.chiffre5.Text = chiffre1h

                            grand.chiffre6.Text = chiffre4b

                        End If

                        grand.signe3.Text = ":"

                    End If

                End If

                ' Rows without a neighbour are blanked and disabled exactly as for placement 1.
                If trd2 = 0 Then

                    grand.chiffre3.Text = "/"

                    grand.chiffre4.Text = "/"

                    grand.resultat2.Text = "/"

                    grand.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    grand.chiffre5.Text = "/"

                    grand.chiffre6.Text = "/"

                    grand.resultat3.Text = "/"

                    grand.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    grand.total.Text = "/"

                    grand.total.Enabled = False

                End If


                ' The multiplier prefixes follow the same rule as for placement 1, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then

                    grand.m1.Text = nombrechiffre & " x"

                    grand.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        grand.m3.Text = nombrechiffre & " x"

                        grand.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        grand.m5.Text = nombrechiffre & " x"

                        grand.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Placement 3 is tried only when neither side snap happened. It looks for this piece
        ' dropped just below a placed odd piece: its top within 10 pixels of ctrl.Top + 53 and its
        ' left within 10 pixels of ctrl.Left. The placed piece's bottom (b) side must have colour
        ' 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()

                                ' For example, with a placed piece at Top 100, Left 200, a drop at
                                ' Top 160, Left 195 gives 160 - 100 - 53 = 7 and -5, so it snaps
                                ' to Top 153, Left 200.
                                If triangle12_2.Top - ctrl.Top - 53 <= 10 And triangle12_2.Top - ctrl.Top - 53 >= -10 And triangle12_2.Left - ctrl.Left <= 10 And triangle12_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"

                                        chiffrage()

                                        chiffre2b = chiffreb

                                        ' The piece snaps to 53 pixels below the placed piece, the
                                        ' vertical spacing that the neighbour tests expect.
                                        triangle12_2.Top = ctrl.Top + 53

                                        triangle12_2.Left = ctrl.Left

                                        triangle12_2.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle12_2.Top = triangle12_1.Top

                                        triangle12_2.Left = triangle12_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' The second neighbour for placement 3 sits exactly 30 pixels to the left. Its right
            ' side (colour 2 or 4) gives chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle12_2.Top = triangle12_1.Top

                                            triangle12_2.Left = triangle12_1.Left

                                            triangle12_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The third neighbour for placement 3 sits exactly 30 pixels to the right. Its left
            ' side (colour 3 or 4) gives chiffre4g and sets trh3. No upper-neighbour test runs
            ' here, because the piece above is the one snapped to.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If triangle12_2.Left + 30 = ctrl3.Left And triangle12_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle12_2.Top = triangle12_1.Top

                                            triangle12_2.Left = triangle12_1.Left

                                            triangle12_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The same exact-overlap check against placed even-numbered pieces runs again for
            ' placement 3.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then

                                    triangle12_2.Enabled = True

                                    triangle12_2.Top = triangle12_1.Top

                                    triangle12_2.Left = triangle12_1.Left

                                    triangle12_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' The exercise form for placement 3 pairs the upper piece's bottom number chiffre2b
            ' with this piece's top number chiffre1h in row 1. Row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim grand As New calculseul

                grand.Show()

                If operation = 1 Then

                    grand.chiffre1.Text = chiffre2b

                    grand.chiffre2.Text = chiffre1h

                    grand.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        grand.chiffre1.Text = chiffre2b

                        grand.chiffre2.Text = chiffre1h

                    Else

                        grand.chiffre1.Text = chiffre1h

                        grand.chiffre2.Text = chiffre2b

                    End If

                    grand.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        grand.chiffre1.Text = chiffre2b

                        grand.chiffre2.Text = chiffre1h

                    Else

                        grand.chiffre1.Text = chiffre1h

                        grand.chiffre2.Text = chiffre2b

                    End If

                    grand.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        grand.chiffre1.Text = chiffre2b

                        grand.chiffre2.Text = chiffre1h

                    Else

                        grand.chiffre1.Text = chiffre1h

                        grand.chiffre2.Text = chiffre2b

                    End If

                    grand.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        grand.chiffre3.Text = chiffre3d

                        grand.chiffre4.Text = chiffre1g

                        grand.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            grand.chiffre3.Text = chiffre3d

                            grand.chiffre4.Text = chiffre1g

                        Else

                            grand.chiffre3.Text = chiffre1g

                            grand.chiffre4.Text = chiffre3d

                        End If

                        grand.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        grand.chiffre5.Text = chiffre4g

                        grand.chiffre6.Text = chiffre1d

                        grand.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            grand.chiffre5.Text = chiffre4g

                            grand.chiffre6.Text = chiffre1d

                        Else

                            grand.chiffre5.Text = chiffre1d

                            grand.chiffre6.Text = chiffre4g

                        End If

                        grand.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            grand.chiffre5.Text = chiffre4g

                            grand.chiffre6.Text = chiffre1d

                        Else

                            grand.chiffre5.Text = chiffre1d

                            grand.chiffre6.Text = chiffre4g

                        End If

                        grand.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            grand.chiffre5.Text = chiffre4g

                            grand.chiffre6.Text = chiffre1d

                        Else

                            grand.chiffre5.Text = chiffre1d

                            grand.chiffre6.Text = chiffre4g

                        End If

                        grand.signe3.Text = ":"


                    End If

                End If

                ' Rows without a neighbour are blanked and disabled as in the other placements.
                If trd3 = 0 Then

                    grand.chiffre3.Text = "/"

                    grand.chiffre4.Text = "/"

                    grand.resultat2.Text = "/"

                    grand.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    grand.chiffre5.Text = "/"

                    grand.chiffre6.Text = "/"

                    grand.resultat3.Text = "/"

                    grand.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    grand.total.Text = "/"

                    grand.total.Enabled = False

                End If

                ' The multiplier prefixes follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    grand.m1.Text = nombrechiffre & " x"

                    grand.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        grand.m3.Text = nombrechiffre & " x"

                        grand.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        grand.m5.Text = nombrechiffre & " x"

                        grand.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' If no placement snapped, the piece returns to triangle12_1's position. Its Enabled state
        ' is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle12_2.Top = triangle12_1.Top

            triangle12_2.Left = triangle12_1.Left

        End If

        ' A successful snap counts one more placed piece and shows the new total in compteur.
        ' Drops rejected by an Exit Sub never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

    End Sub


End Class
