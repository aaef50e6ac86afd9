' Handles the release of the triangle36_2 piece on Panel1: it tries to lock the piece next to a
' piece that is already placed, then turns the matching edges into arithmetic lines for the
' player. It looks for a disabled anchor in a fixed order: about 30 px to the piece's left, then
' about 30 px to its right, then about 53 px above it. When it finds one, it snaps the piece,
' disables it and checks the two other neighbours for colour and number. Colour and number lookups
' go through couleur_triangle and chiffrage, which read couleur1 and chiffre and leave their
' answers in couleur and chiffred, chiffreg or chiffreb. A mismatch or an overlap sends the piece
' back to triangle36_1's position. A success opens a calculseul form and raises the piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. The three anchor cases are tried one
    ''' after another, and each later case runs only if the earlier ones found nothing. Every failed
    ''' colour test and every overlap leaves through Exit Sub, so the calculseul form and the
    ''' counter are reached only when the snap and all neighbour checks passed.
    ''' </summary>
    Private Sub triangle36_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_2.MouseUpEvent

        ' Button 1 is the left button and 2 the right one. A right release shows triangle36_3 in
        ' place of this piece and brings it to the front of Panel1. The rest of the method does not
        ' run after a right release.
        If e.button = 2 Then
            triangle36_2.Visible = False
            triangle36_3.Visible = True
            triangle36_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The placement logic below runs for every button
        ' except the right one.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record, for anchor cases 1, 2 and 3, whether an anchor was found (trg)
        ' and whether the second and third neighbours matched (trd, trh). They are reset on every
        ' release. The neighbour numbers such as chiffre2d are not reset, and are read only when
        ' their flag was set during this release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's edges. chiffre1g is paired with a piece
        ' touching from 30 px to the left, chiffre1d with one 30 px to the right, and chiffre1h
        ' with one 53 px above, as the three cases below show.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 3
        ' Case 1 looks for a placed piece lying about 30 px to the left of this one. Only names
        ' with an odd suffix (1, 3 or 5) are built here, for a from 1 to 61. For each name the
        ' whole of Panel1.Controls is scanned for a control with exactly that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece as already placed. The height test allows
                        ' snapping only when the piece was released higher than one triangle1_1
                        ' height above socle1's top. A lower release finds no anchor in any case
                        ' and is sent back at the end.
                        If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 strips the eight letters of "triangle", so a
                            ' control named triangle12_3 gives coul12_3d. couleur_triangle reads
                            ' couleur1 and sets couleur, so this assignment has to come first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must lie within -10..10. With an anchor at Left 100,
                            ' Top 200, a release at Left 137, Top 195 gives 137 - 130 = 7 and 195
                            ' - 200 = -5, so it matches and snaps to Left 130, Top 200. At Left
                            ' 142 the offset is 12 and that anchor is ignored.
                            If (triangle36_2.Top - ctrl.Top) <= 10 And (triangle36_2.Top - ctrl.Top) >= -10 And (triangle36_2.Left - (ctrl.Left + 30)) <= 10 And (triangle36_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Colours 2 and 4 are accepted on the anchor's d side. Code 4 is
                                ' accepted by every colour test in this method; the other accepted
                                ' code depends on which side is joined (2 for d, 3 for g, 1 for
                                ' b).
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre in the same way couleur_triangle
                                    ' reads couleur1. Its result in chiffred becomes chiffre2d,
                                    ' which is written on the first line of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the anchor's grid. That
                                    ' is why the neighbour checks below can use exact equality
                                    ' instead of the ±10 tolerance.
                                    triangle36_2.Top = ctrl.Top
                                    triangle36_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed in the same way as
                                    ' the anchor. This is why the overlap scan below has to skip
                                    ' the piece's own name.
                                    triangle36_2.Enabled = False
                                    'or --> voir la couleur du triangle
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle36_1's
                                    ' position and stops the handler, so neither the form nor the
                                    ' counter is touched.
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour in case 1 is a placed piece exactly 30 px to the right of the
        ' snapped piece. It is read through its g entries and accepted for colours 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This needs an exact grid match. A neighbour that is only close
                                ' by is ignored rather than rejected.
                                If triangle36_2.Left + 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's number and is later
                                        ' paired with chiffre1d on the form's second line.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the placement.
                                        ' The piece is re-enabled and moved back, so the anchor
                                        ' found above is abandoned and nothing is counted.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour in case 1 is a placed piece exactly 53 px above, checked through its
        ' b entries with colours 1 or 4. A match fills chiffre4b and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with this piece snapped at Top 253, a placed piece
                                ' at Top 200 with the same Left passes, because 253 - 53 = 200.
                                If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' The wrong colour on the upper neighbour undoes the snap
                                        ' in the same way as a wrong side neighbour.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan: the even-suffix names (2, 4, 6) are checked for a placed control on
        ' exactly the same Top and Left as this piece. triangle36_2 has an even suffix itself and
        ' is disabled after snapping, so its own name must be excluded or every snapped drop would
        ' be rejected. The scan runs whatever the flags hold, and an overlap exits before the form
        ' and the counter even when neighbours already matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                ' Re-enabling undoes the placed mark set during snapping before
                                ' the piece goes back to triangle36_1's position.
                                triangle36_2.Enabled = True
                                triangle36_2.Top = triangle36_1.Top
                                triangle36_2.Left = triangle36_1.Left
                                triangle36_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only case 1 reaches this block, and only when every check above passed without an early
        ' exit.
        If trg1 = 1 Then
            'on utilise une nouvelle instance de calculseul ,
            '((((((((((((( il faut que les zones resultats avec barre soient désactivées sinon le participant peut écrire dedans avec le clavier
            Dim fenetre As New calculseul
            ' fenetre is local to this block, so the handler keeps no reference to the form once
            ' it returns. Every successful release opens one more form.
            fenetre.Show()
            ' operation picks the sign. 1 writes the anchor's number first and this piece's number
            ' second with +. 2 and 4 put the larger first, so with chiffre2d at 4 and chiffre1g at
            ' 6 the line reads 6 - 4, and equal values put chiffre1g first. 3 orders the two at
            ' random with x.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd is below 1, so 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2 with equal chance, which picks the factor
                ' written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction, so 6 and 3 give 6 :
                ' 3 whichever piece carries the 6.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If
            ' The second line pairs the right-hand neighbour's chiffre3g with chiffre1d, using the
            ' same sign and ordering rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4b
                    fenetre.chiffre6.Text = chiffre1h
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If
            ' A line with no matching neighbour gets / in its operand boxes and a disabled result
            ' box, so only lines that exist can be answered.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' With neither neighbour matched, the form holds a single operation, so the total box
            ' is blanked and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If
            'afficher la multiplication en dessous de la ligne
            If chiffremultiple = 1 Then
                ' Each operand box on the first line gets a label of nombrechiffre followed by x.
                ' The second and third lines get theirs only when their neighbour matched.
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Case 2 is tried only when case 1 found nothing. It looks for a placed piece about 30 px
        ' to the right, which means this piece lies near ctrl.Left - 30. The anchor is checked
        ' through its g entries with colours 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with an anchor at Left 100, this piece must have
                                ' been released between Left 60 and 80 (target 70) and within 10
                                ' of the anchor's Top.
                                If triangle36_2.Top - ctrl.Top <= 10 And triangle36_2.Top - ctrl.Top >= -10 And triangle36_2.Left - (ctrl.Left - 30) <= 10 And triangle36_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d on the form's first
                                        ' line. gauche is set here and in no other branch of this
                                        ' method.
                                        chiffre2g = chiffreg
                                        triangle36_2.Top = ctrl.Top
                                        ' The snap mirrors case 1: the piece is placed at
                                        ' ctrl.Left - 30 instead of + 30.
                                        triangle36_2.Left = ctrl.Left - 30
                                        triangle36_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour in case 2 is a placed piece exactly 30 px to the left, read
            ' through its d entries and accepted for colours 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Case 3 also fills chiffre3d, but only one case runs
                                            ' per release, so the value read later belongs to the
                                            ' current case.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour in case 2 uses the same test as in case 1: exactly 53 px above,
            ' b entries, colours 1 or 4, filling chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap scan as before. On this path it runs a second time, now
            ' after the case 2 snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True

                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the case 2 form, the anchor's chiffre2g meets chiffre1d on the first line, the
            ' left neighbour's chiffre3d meets chiffre1g on the second, and chiffre4b meets
            ' chiffre1h on the third. The sign and order rules are those of case 1.
            If trg2 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()
                If operation = 1 Then
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d

                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = ":"
                    End If

                End If
                ' The blanking rules match case 1, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                'afficher la multiplication en dessous de la ligne
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Case 3 is tried only when neither side anchor was found. It looks for a placed piece
        ' about 53 px above, through that anchor's b entries with colours 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with an anchor at Top 200, Left 100, a release at
                                ' Top 258, Left 96 gives 258 - 200 - 53 = 5 and 96 - 100 = -4, so
                                ' the piece snaps to Top 253, Left 100.
                                If triangle36_2.Top - ctrl.Top - 53 <= 10 And triangle36_2.Top - ctrl.Top - 53 >= -10 And (triangle36_2.Left - ctrl.Left) <= 10 And (triangle36_2.Left - ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap keeps the exact 53 px spacing, so the side
                                        ' checks below can compare Top exactly with pieces in this
                                        ' piece's own row.
                                        triangle36_2.Top = ctrl.Top + 53
                                        triangle36_2.Left = ctrl.Left
                                        triangle36_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In case 3 both neighbours are side pieces. The first is exactly 30 px to the left (d
            ' entries, colours 2 or 4) and fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The second side neighbour is exactly 30 px to the right (g entries, colours 3 or 4)
            ' and fills chiffre4g and trh3. Here trh3 refers to a side piece, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_2.Left + 30 = ctrl3.Left And triangle36_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the overlap scan after the case 3 snap. On this path it is the third run of
            ' the same scan.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True

                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the case 3 form, chiffre2b meets chiffre1h on the first line, chiffre3d meets
            ' chiffre1g on the second, and chiffre4g meets chiffre1d on the third.
            If trg3 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()
                If operation = 1 Then
                    fenetre.chiffre1.Text = chiffre2b
                    fenetre.chiffre2.Text = chiffre1h
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h
                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b
                    End If
                    fenetre.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h

                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b

                    End If
                    fenetre.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h
                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b
                    End If

                    fenetre.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4g
                        fenetre.chiffre6.Text = chiffre1d
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match the other cases, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                'afficher la multiplication en dessous de la ligne
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No anchor was found in any case, which includes releases too low to pass the socle1
        ' height test, so the piece goes back to triangle36_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_2.Top = triangle36_1.Top
            triangle36_2.Left = triangle36_1.Left
        End If

        ' This is reached only when an anchor was found and no check exited early.
        ' compteurtriangle is raised once per such release and copied into compteur's text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
