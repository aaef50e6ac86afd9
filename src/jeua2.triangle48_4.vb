' Handles the release of the draggable piece triangle48_4 on Panel1. A right click swaps it for
' triangle48_5; any other button tries to snap it against an already placed odd-suffixed piece.
' Three placements are tried in order, each only if the earlier ones did not snap: to the right of
' a piece, then to its left, then below it. After a snap, the other two neighbours at exact grid
' offsets are checked, each touching side's colour is validated through couleur_triangle and its
' number read through chiffrage, and a wrong colour or an occupied spot sends the piece back to
' triangle48_1's position. A successful drop opens a calculseul form holding up to three number
' pairs and increments the placement counter.
Imports System.Media

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Everything it touches (the tr* flags, the
    ''' chiffre* values, couleur, operation, the counter) is a form-level field, so the order of the
    ''' steps below decides what each later block sees.
    ''' </summary>
    Private Sub triangle48_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_4.MouseUpEvent

        ' Button 2 swaps the piece for triangle48_5 and leaves before any placement logic, so a
        ' right click never snaps, opens a form or counts.
        If e.button = 2 Then
            triangle48_4.Visible = False
            triangle48_5.Visible = True
            ' Brought to front so the swapped-in piece is drawn above overlapping controls in
            ' Panel1.
            triangle48_5.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown ends the drag state kept in that field; the placement code below
        ' still runs for any button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If


        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers on its g, d and h sides; each is paired with the number a
        ' touching neighbour shows on the facing side.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 4

        ' Attempt 1: the slot 30 px to the right of a placed piece. Only suffixes 1, 3 and 5 are
        ' scanned, so triangle48_4 (suffix 4) can never match itself here. Each candidate name is
        ' found by walking every control of Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Builds names such as triangle12_3 for a = 12, b = 3.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Disabled marks a piece already placed. The drop must also be higher than
                        ' socle1's top minus one triangle height, so a drop on the base area does
                        ' not snap.
                        If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the word triangle, so triangle12_3 gives
                            ' coul12_3d. The trailing letter names the side whose colour
                            ' couleur_triangle is asked for; couleur is read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' The snap window is ±10 px around the slot 30 px right of ctrl.
                            ' Example: ctrl at Left 100, Top 200 and a drop at Left 135, Top 195
                            ' give differences 5 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left + 30) <= 10 And triangle48_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colours 3 and 4 are accepted on the neighbour's d side. Any
                                ' other colour sends the piece back to triangle48_1's spot and
                                ' ends the handler without counting.
                                If (couleur = 3 Or couleur = 4) Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage works from the name in chiffre; afterwards
                                    ' chiffred is taken as the neighbour's number for the first
                                    ' pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle48_4.Top = ctrl.Top
                                    triangle48_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the state
                                    ' every scan tests. The loop keeps going, so a later matching
                                    ' control is compared against the new position.
                                    triangle48_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' No snap has disabled the piece at this point unless an
                                    ' earlier control matched, so Enabled is not touched here.
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' With the position now exact, a right neighbour must sit exactly 30 px further right on
        ' the same Top. Exact equality works because every snap lands on these fixed offsets.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The right neighbour touches with its g side; its number is later
                                ' paired with this piece's chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle48_4.Left + 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                    ' Colours 1 to 4 are accepted here. Any other value undoes the
                                    ' snap and re-enables the piece so it can be dragged again.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' Held in chiffre3g for the second pair on the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' The piece above has the same Left and sits exactly 53 px higher, touching with its b
        ' side. Example: snapped at Left 130, Top 200, the piece above must be at Left 130, Top
        ' 147.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                    ' Only colours 1 and 4 are accepted on a b side; attempts 2
                                    ' and 3 apply the same rule.
                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Paired later with this piece's chiffre1h as the third
                                        ' pair.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over suffixes 2, 4 and 6: a placed piece at exactly the same position
        ' means the spot is taken, and the piece goes back to triangle48_1's spot. This runs even
        ' when attempt 1 did not snap, comparing against the unchanged drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test is needed because triangle48_4 is itself even-suffixed
                            ' and was disabled by the snap, so without it the piece would match
                            ' itself and always be rejected.
                            If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                triangle48_4.Enabled = True

                                triangle48_4.Top = triangle48_1.Top
                                triangle48_4.Left = triangle48_1.Left
                                triangle48_4.Enabled = True

                                Exit Sub

                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Builds the exercise: a new calculseul form for each successful drop, shown first and
        ' then filled field by field.
        If trg1 = 1 Then

            Dim nouveauFORM As New calculseul
            nouveauFORM.Show()

            ' operation picks the sign. Values 1 to 4 mean +, -, x and :, and any other value
            ' leaves the first pair and its sign unfilled. For addition the neighbour's number is
            ' always written first.
            If operation = 1 Then
                nouveauFORM.chiffre1.Text = chiffre2d
                nouveauFORM.chiffre2.Text = chiffre1g
                nouveauFORM.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the expected result is not
                ' negative. On a tie the Else branch writes chiffre1g first, which shows the same
                ' values.
                If chiffre2d > chiffre1g Then
                    nouveauFORM.chiffre1.Text = chiffre2d
                    nouveauFORM.chiffre2.Text = chiffre1g
                Else
                    nouveauFORM.chiffre1.Text = chiffre1g
                    nouveauFORM.chiffre2.Text = chiffre2d
                End If

                nouveauFORM.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with about equal chance. The draw only decides which number of the product
                ' is written first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nouveauFORM.chiffre1.Text = chiffre2d
                    nouveauFORM.chiffre2.Text = chiffre1g
                Else
                    nouveauFORM.chiffre1.Text = chiffre1g
                    nouveauFORM.chiffre2.Text = chiffre2d
                End If
                nouveauFORM.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the larger number first, by the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    nouveauFORM.chiffre1.Text = chiffre2d
                    nouveauFORM.chiffre2.Text = chiffre1g
                Else
                    nouveauFORM.chiffre1.Text = chiffre1g
                    nouveauFORM.chiffre2.Text = chiffre2d

                End If

                nouveauFORM.signe1.Text = ":"

            End If

            ' The second pair exists only if the right neighbour was found; it follows the same
            ' ordering rules per operation as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveauFORM.chiffre3.Text = chiffre3g
                    nouveauFORM.chiffre4.Text = chiffre1d
                    nouveauFORM.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveauFORM.chiffre3.Text = chiffre3g
                        nouveauFORM.chiffre4.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre3.Text = chiffre1d
                        nouveauFORM.chiffre4.Text = chiffre3g
                    End If

                    nouveauFORM.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveauFORM.chiffre3.Text = chiffre3g
                        nouveauFORM.chiffre4.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre3.Text = chiffre1d
                        nouveauFORM.chiffre4.Text = chiffre3g
                    End If
                    nouveauFORM.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveauFORM.chiffre3.Text = chiffre3g
                        nouveauFORM.chiffre4.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre3.Text = chiffre1d
                        nouveauFORM.chiffre4.Text = chiffre3g

                    End If

                    nouveauFORM.signe2.Text = ":"

                End If
            End If
            ' The third pair comes from the piece above and uses the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveauFORM.chiffre5.Text = chiffre4b
                    nouveauFORM.chiffre6.Text = chiffre1h
                    nouveauFORM.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouveauFORM.chiffre5.Text = chiffre4b
                        nouveauFORM.chiffre6.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre5.Text = chiffre1h
                        nouveauFORM.chiffre6.Text = chiffre4b
                    End If

                    nouveauFORM.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveauFORM.chiffre5.Text = chiffre4b
                        nouveauFORM.chiffre6.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre5.Text = chiffre1h
                        nouveauFORM.chiffre6.Text = chiffre4b
                    End If
                    nouveauFORM.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouveauFORM.chiffre5.Text = chiffre4b
                        nouveauFORM.chiffre6.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre5.Text = chiffre1h
                        nouveauFORM.chiffre6.Text = chiffre4b

                    End If

                    nouveauFORM.signe3.Text = ":"

                End If
            End If
            ' A missing pair is filled with "/" and its result box disabled, so only real pairs
            ' can be answered.
            If trd1 = 0 Then
                nouveauFORM.chiffre3.Text = "/"
                nouveauFORM.chiffre4.Text = "/"
                nouveauFORM.resultat2.Text = "/"
                nouveauFORM.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                nouveauFORM.chiffre5.Text = "/"
                nouveauFORM.chiffre6.Text = "/"
                nouveauFORM.resultat3.Text = "/"
                nouveauFORM.resultat3.Enabled = False
            End If

            ' With only the first pair present there is nothing to add up, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                nouveauFORM.total.Text = "/"
                nouveauFORM.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each shown number gets nombrechiffre followed by x as a
            ' prefix. m1 and m2 always get it; the others only for pairs that exist.
            If chiffremultiple = 1 Then

                nouveauFORM.m1.Text = nombrechiffre & " x"
                nouveauFORM.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveauFORM.m3.Text = nombrechiffre & " x"
                    nouveauFORM.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveauFORM.m5.Text = nombrechiffre & " x"
                    nouveauFORM.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Attempt 2 runs only if attempt 1 did not snap. It targets the slot 30 px left of a
        ' placed piece, matching that piece's g side against this piece's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The window is ±10 px around Left - 30. Example: ctrl at Left
                                ' 100, Top 200 and a drop at Left 64, Top 208 give -6 and 8, so
                                ' the piece snaps to Left 70, Top 200.
                                If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left - 30) <= 10 And triangle48_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If ((couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4)) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_4.Top = ctrl.Top
                                        ' The exact offset set here is what the neighbour checks
                                        ' below compare with by equality.
                                        triangle48_4.Left = ctrl.Left - 30
                                        triangle48_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never reads it.
                                        gauche = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' The left neighbour must sit exactly 30 px further left and touches with its d side
            ' (colours 3 or 4); its number is paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If



            ' The piece above is checked again with the same b-side rule, filling the same
            ' chiffre4b field as attempt 1.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check as in attempt 1. If attempt 2 did not snap, the piece has not
            ' moved and is checked at its drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Same form layout as attempt 1, with the pairs (chiffre2g, chiffre1d), (chiffre3d,
            ' chiffre1g) and (chiffre4b, chiffre1h), each ordered by the operation rules.
            If trg2 = 1 Then

                Dim nouveauFORM As New calculseul
                nouveauFORM.Show()
                If operation = 1 Then
                    nouveauFORM.chiffre1.Text = chiffre2g
                    nouveauFORM.chiffre2.Text = chiffre1d
                    nouveauFORM.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        nouveauFORM.chiffre1.Text = chiffre2g
                        nouveauFORM.chiffre2.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1d
                        nouveauFORM.chiffre2.Text = chiffre2g
                    End If
                    nouveauFORM.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same 1-or-2 draw as in attempt 1 decides the order of the product.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveauFORM.chiffre1.Text = chiffre2g
                        nouveauFORM.chiffre2.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1d
                        nouveauFORM.chiffre2.Text = chiffre2g
                    End If
                    nouveauFORM.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveauFORM.chiffre1.Text = chiffre2g
                        nouveauFORM.chiffre2.Text = chiffre1d
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1d
                        nouveauFORM.chiffre2.Text = chiffre2g
                    End If
                    nouveauFORM.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveauFORM.chiffre3.Text = chiffre3d
                        nouveauFORM.chiffre4.Text = chiffre1g
                        nouveauFORM.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If

                        nouveauFORM.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If
                        nouveauFORM.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If

                        nouveauFORM.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveauFORM.chiffre5.Text = chiffre4b
                        nouveauFORM.chiffre6.Text = chiffre1h
                        nouveauFORM.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouveauFORM.chiffre5.Text = chiffre4b
                            nouveauFORM.chiffre6.Text = chiffre1h
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1h
                            nouveauFORM.chiffre6.Text = chiffre4b
                        End If

                        nouveauFORM.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveauFORM.chiffre5.Text = chiffre4b
                            nouveauFORM.chiffre6.Text = chiffre1h
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1h
                            nouveauFORM.chiffre6.Text = chiffre4b
                        End If
                        nouveauFORM.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nouveauFORM.chiffre5.Text = chiffre4b
                            nouveauFORM.chiffre6.Text = chiffre1h
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1h
                            nouveauFORM.chiffre6.Text = chiffre4b
                        End If
                        nouveauFORM.signe3.Text = ":"
                    End If
                End If

                ' Missing pairs are marked and their inputs disabled exactly as in attempt 1.
                If trd2 = 0 Then
                    nouveauFORM.chiffre3.Text = "/"
                    nouveauFORM.chiffre4.Text = "/"
                    nouveauFORM.resultat2.Text = "/"
                    nouveauFORM.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    nouveauFORM.chiffre5.Text = "/"
                    nouveauFORM.chiffre6.Text = "/"
                    nouveauFORM.resultat3.Text = "/"
                    nouveauFORM.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    nouveauFORM.total.Text = "/"
                    nouveauFORM.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    nouveauFORM.m1.Text = nombrechiffre & " x"
                    nouveauFORM.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveauFORM.m3.Text = nombrechiffre & " x"
                        nouveauFORM.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveauFORM.m5.Text = nombrechiffre & " x"
                        nouveauFORM.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' Attempt 3 runs only if neither side snap worked. It targets the slot 53 px below a
        ' placed piece, matching that piece's b side (colours 1 or 4) against this piece's
        ' chiffre1h.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 96, Top
                                ' 258 give 258 - 200 - 53 = 5 and 96 - 100 = -4, both within 10,
                                ' so the piece snaps to Left 100, Top 253.
                                If triangle48_4.Top - ctrl.Top - 53 <= 10 And triangle48_4.Top - ctrl.Top - 53 >= -10 And (triangle48_4.Left - ctrl.Left <= 10 And triangle48_4.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_4.Top = ctrl.Top + 53
                                        triangle48_4.Left = ctrl.Left
                                        triangle48_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The left neighbour sits 30 px to the left on the same Top and touches with its d
            ' side; its number is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour sits 30 px to the right and touches with its g side (colours 1
            ' to 4). Its number is paired with chiffre1d, recorded in trh3 and shown as the third
            ' pair.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle48_4.Left + 30 = ctrl3.Left And triangle48_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check, here against the spot below the piece that was snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                    triangle48_4.Enabled = True

                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True

                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Form pairs for this attempt: (chiffre2b, chiffre1h), (chiffre3d, chiffre1g) and
            ' (chiffre4g, chiffre1d).
            If trg3 = 1 Then

                Dim nouveauFORM As New calculseul
                nouveauFORM.Show()

                If operation = 1 Then
                    nouveauFORM.chiffre1.Text = chiffre2b
                    nouveauFORM.chiffre2.Text = chiffre1h
                    nouveauFORM.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        nouveauFORM.chiffre1.Text = chiffre2b
                        nouveauFORM.chiffre2.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1h
                        nouveauFORM.chiffre2.Text = chiffre2b
                    End If
                    nouveauFORM.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveauFORM.chiffre1.Text = chiffre2b
                        nouveauFORM.chiffre2.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1h
                        nouveauFORM.chiffre2.Text = chiffre2b
                    End If
                    nouveauFORM.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nouveauFORM.chiffre1.Text = chiffre2b
                        nouveauFORM.chiffre2.Text = chiffre1h
                    Else
                        nouveauFORM.chiffre1.Text = chiffre1h
                        nouveauFORM.chiffre2.Text = chiffre2b
                    End If
                    nouveauFORM.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveauFORM.chiffre3.Text = chiffre3d
                        nouveauFORM.chiffre4.Text = chiffre1g
                        nouveauFORM.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If

                        nouveauFORM.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If
                        nouveauFORM.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveauFORM.chiffre3.Text = chiffre3d
                            nouveauFORM.chiffre4.Text = chiffre1g
                        Else
                            nouveauFORM.chiffre3.Text = chiffre1g
                            nouveauFORM.chiffre4.Text = chiffre3d
                        End If

                        nouveauFORM.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveauFORM.chiffre5.Text = chiffre4g
                        nouveauFORM.chiffre6.Text = chiffre1d
                        nouveauFORM.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            nouveauFORM.chiffre5.Text = chiffre4g
                            nouveauFORM.chiffre6.Text = chiffre1d
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1d
                            nouveauFORM.chiffre6.Text = chiffre4g
                        End If

                        nouveauFORM.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveauFORM.chiffre5.Text = chiffre4g
                            nouveauFORM.chiffre6.Text = chiffre1d
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1d
                            nouveauFORM.chiffre6.Text = chiffre4g
                        End If
                        nouveauFORM.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nouveauFORM.chiffre5.Text = chiffre4g
                            nouveauFORM.chiffre6.Text = chiffre1d
                        Else
                            nouveauFORM.chiffre5.Text = chiffre1d
                            nouveauFORM.chiffre6.Text = chiffre4g
                        End If
                        nouveauFORM.signe3.Text = ":"

                    End If
                End If

                ' Missing pairs are marked and disabled as in the other attempts.
                If trd3 = 0 Then
                    nouveauFORM.chiffre3.Text = "/"
                    nouveauFORM.chiffre4.Text = "/"
                    nouveauFORM.resultat2.Text = "/"
                    nouveauFORM.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    nouveauFORM.chiffre5.Text = "/"
                    nouveauFORM.chiffre6.Text = "/"
                    nouveauFORM.resultat3.Text = "/"
                    nouveauFORM.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    nouveauFORM.total.Text = "/"
                    nouveauFORM.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    nouveauFORM.m1.Text = nombrechiffre & " x"
                    nouveauFORM.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveauFORM.m3.Text = nombrechiffre & " x"
                        nouveauFORM.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveauFORM.m5.Text = nombrechiffre & " x"
                        nouveauFORM.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If


        ' With no snap at all the piece returns to triangle48_1's position. It is still enabled,
        ' so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_4.Top = triangle48_1.Top
            triangle48_4.Left = triangle48_1.Left
        End If

        ' Only a completed placement reaches here with a flag set, since every rejection above
        ' leaves through Exit Sub. compteur shows the running count of successful drops.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
