' Handles the release of the draggable triangle55_5 piece on Panel1. A right-button release swaps
' it for triangle55_6; any other release tries to lock it beside or above a piece already fixed on
' the board, and on success opens a calculseul form with one arithmetic row per touching edge.
' Fixed pieces are recognised by Enabled = False, which is also how this handler marks
' triangle55_5 once it snaps. Three placements are tried in turn: to the right of, to the left of
' and above a fixed piece, each followed by checks for further neighbours and for an already
' occupied spot. Edge tests run through form-level state: couleur1 is set, couleur_triangle is
' called and couleur is read, and likewise chiffre, chiffrage and chiffreg, chiffred or chiffreh,
' so each assignment must come before its call.
Partial Public Class jeua2
    Inherits Form


    ''' <summary>
    ''' The event's button value decides the path. Value 2 (the right button in the VB6 mouse
    ''' convention) returns right after the swap. Every other value runs the snapping logic below,
    ''' and value 1 also clears the drag flag first.
    ''' </summary>
    Private Sub triangle55_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_5.MouseUpEvent
        ' The swap only changes visibility. triangle55_6 keeps its own position, and nothing is
        ' snapped, counted or shown in a result form.
        If e.button = 2 Then
            triangle55_5.Visible = False
            triangle55_6.Visible = True
            triangle55_6.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown, but the snapping below still runs for any
        ' button value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release because they are form-level state left from
        ' the previous drop. Later blocks test them: trg1 and trg2 decide whether the left-side
        ' and upward attempts run at all.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands. Each result row pairs one of them with a
        ' neighbour's value. chiffre1g goes with a neighbour's "d" value, chiffre1d with a
        ' neighbour's "g" value, and chiffre1b with a value read through an "h" key.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1



        ' First attempt: find a fixed piece whose right side this piece can sit against. Names are
        ' built as triangle<a>_<b> with a from 1 to 61, so only controls named inside that range
        ' are ever considered.
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are scanned, so triangle55_5 (suffix 5) can never
            ' be matched as its own neighbour.
            For b = 2 To 6 Step 2
                ' The name is rebuilt for every pair, and each name is then sought by a full scan
                ' of Panel1.Controls, so this pass walks the panel 61 × 3 times.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed pieces count, and only those whose Top lies above socle1.Top
                        ' minus one piece height (triangle1_1.Height). For example, with
                        ' socle1.Top = 500 and a height of 53, only Tops under 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d". A
                            ' length of 12 keeps the whole remainder for every name built here,
                            ' and the trailing letter selects which edge key of that piece is
                            ' formed.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
                            ' couleur1 is assigned just before this call and couleur is read just
                            ' after it, so the call must stay between them. Moving it would test
                            ' the value left from the previous neighbour.
                            couleur_triangle()
                            ' Snap window: the drop must lie within 10 units, both ways, of the
                            ' spot 30 units right of the fixed piece at the same Top. Example: a
                            ' fixed piece at Left 100, Top 200 and a drop at Left 135, Top 195
                            ' give 135 − 130 = 5 and 195 − 200 = −5, both within ±10, so the drop
                            ' matches.
                            If (triangle55_5.Top - ctrl.Top <= 10) And (triangle55_5.Top - ctrl.Top >= -10) And (triangle55_5.Left - (ctrl.Left + 30) <= 10) And (triangle55_5.Left - (ctrl.Left + 30) >= -10) Then


                                ' A right-side contact is accepted only when couleur is 3 or 4.
                                ' Any other value cancels the whole drop at once: the piece
                                ' returns to triangle55_2's spot and no later check or result form
                                ' runs.
                                If couleur = 3 Or couleur = 4 Then
                                    ' This is the same key as couleur1, built with & instead of +.
                                    ' Both concatenate here because every part is a string.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set before the call and chiffred is read after
                                    ' it. The value is copied into chiffre2d so the first row
                                    ' keeps it even after chiffrage is called again for other
                                    ' edges.
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact grid position. The neighbour and
                                    ' occupancy checks below depend on this, because they compare
                                    ' coordinates with = and no tolerance.
                                    triangle55_5.Top = ctrl.Top
                                    triangle55_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed, the same state used to
                                    ' recognise other fixed pieces. Rejections in the later checks
                                    ' set Enabled back to True.
                                    triangle55_5.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to where triangle55_2 sits.
                                    ' Exit Sub skips the counter and any result form.
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next

            Next
        Next


        ' Second-row check for the right-side placement. It looks for a fixed piece exactly 30
        ' units to the right at the same Top and reads it through its "g" key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only fixed pieces are considered here, and unlike the first scan
                            ' there is no height limit against socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This needs an exact match: the neighbour's Left must equal this
                                ' piece's Left plus 30, and the two Tops must be equal. Example:
                                ' this piece snapped at Left 130, Top 200 matches a fixed piece at
                                ' Left 160, Top 200.
                                If (triangle55_5.Left + 30 = ctrl2.Left) And (triangle55_5.Top = ctrl2.Top) Then

                                    ' A left-side contact is accepted only when couleur is 2 or 4.
                                    ' Otherwise the whole drop is cancelled, even though the first
                                    ' contact matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored as chiffre3g for the second result row, where it
                                        ' is paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        ' The piece is re-enabled because the first contact
                                        ' already disabled it. Left disabled, later scans would
                                        ' treat it as a fixed piece sitting at triangle55_2's
                                        ' spot.
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next


        End If
        ' Third-row check: a fixed piece exactly 53 units lower at the same Left, read through its
        ' "h" key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: this piece snapped at Top 200, Left 130 matches a fixed
                                ' piece at Top 253, Left 130. The 53-unit step is the same
                                ' vertical offset the upward attempt uses later.
                                If (triangle55_5.Top + 53 = ctrl3.Top) And (triangle55_5.Left = ctrl3.Left) Then

                                    ' Any couleur from 1 to 4 is accepted for this contact. Only a
                                    ' value outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Kept in chiffre4h for the third row, where it is paired
                                        ' with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the odd suffixes 1, 3 and 5. If a fixed piece sits at exactly this
        ' piece's Top and Left, the spot is taken and the drop is cancelled. This runs whether or
        ' not the first attempt snapped, and always before any result form is built.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle55_5, which is itself disabled after
                            ' snapping, from counting as the occupant of its own spot.
                            If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                ' The piece is made movable again before it is returned, since the
                                ' snap may already have disabled it.
                                triangle55_5.Enabled = True
                                triangle55_5.Top = triangle55_2.Top
                                triangle55_5.Left = triangle55_2.Left
                                triangle55_5.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next


        ' Builds the result form for the right-side placement. The operator for every row comes
        ' from operation: 1 gives +, 2 gives −, 3 gives x and 4 gives :.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each accepted drop, before its
            ' labels are filled, so every accepted drop opens its own window.
            Dim resultat As New calculseul
            resultat.Show()
            ' For addition the neighbour's value goes first. An operation value outside 1 to 4
            ' leaves the row's labels and sign as the form created them.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts first whichever operand compares greater. With chiffre2d = 3
                ' and chiffre1g = 8 the row reads 8 − 3; when the two are equal, chiffre1g goes
                ' first.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1 or 2
                ' with equal odds because Rnd returns values in [0, 1). The result only picks
                ' which factor is shown first.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. For example, values 2
                ' and 8 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the neighbour to the right was found. It pairs chiffre3g
            ' with chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If


            ' Row 3 is filled only if the piece below was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows "/" in both operand labels and in its answer field,
            ' and that field is disabled so nothing can be entered there.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total field is blanked and disabled as well, so a total
            ' is asked for only when at least two rows are present.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each operand in a present row gets a prefix of
            ' nombrechiffre followed by " x". Prefix labels of missing rows are left unchanged.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, run only when the right-side snap did not happen. It repeats the scan,
        ' now looking for a fixed piece whose left side this piece can sit against.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Window around the spot 30 units left of the fixed piece.
                                ' Example: a fixed piece at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 − 170 = −5 and 108 − 100 = 8, both within
                                ' ±10, so the piece snaps to Left 170, Top 100.
                                If (triangle55_5.Top - ctrl.Top <= 10) And (triangle55_5.Top - ctrl.Top >= -10) And (triangle55_5.Left - (ctrl.Left - 30) <= 10) And (triangle55_5.Left - (ctrl.Left - 30) >= -10) Then


                                    ' This contact uses the fixed piece's "g" key and requires
                                    ' couleur 2 or 4, the same rule the first attempt applied to a
                                    ' right-hand neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_5.Top = ctrl.Top
                                        triangle55_5.Left = ctrl.Left - 30
                                        triangle55_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' Looks for a second neighbour exactly 30 units to the left, read through its "d" key
            ' and accepted for couleur 3 or 4. Its value becomes chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle55_5.Left - 30 = ctrl2.Left) And (triangle55_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The same check as in the first attempt for a piece exactly 53 units below, filling
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle55_5.Top + 53 = ctrl3.Top) And (triangle55_5.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check for the left-side attempt, with the same rule as before. It runs
            ' even if trg2 stayed 0.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Result form for the left-side placement. Row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, using the
            ' same operator and ordering rules as the first form.
            If trg2 = 1 Then
                Dim resultat As New calculseul
                resultat.Show()
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = ":"
                End If
                ' Row 2 is present only when trd2 was set by the check for a neighbour on the
                ' left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is present only when trh2 was set by the check for a piece below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked and disabled as in the first form, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If
                ' Prefixes work as before, limited to the rows found in this attempt.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If




        ' Third attempt, reached only when neither side snap happened: place this piece directly
        ' above a fixed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Window around the spot 53 units above the fixed piece at the
                                ' same Left. Example: a fixed piece at Top 300, Left 120 and a
                                ' drop at Top 250, Left 125 give 250 − 300 + 53 = 3 and 125 − 120
                                ' = 5, so the piece snaps to Top 247, Left 120.
                                If (triangle55_5.Top - ctrl.Top + 53 <= 10) And (triangle55_5.Top - ctrl.Top + 53 >= -10) And (triangle55_5.Left - ctrl.Left <= 10) And (triangle55_5.Left - ctrl.Left >= -10) Then


                                    ' Any couleur from 1 to 4 accepts this contact. The fixed
                                    ' piece's value, read through its "h" key, becomes chiffre2h
                                    ' for row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece exactly 53 units above keeps it on the
                                        ' grid that the exact 30-unit horizontal checks and the
                                        ' occupancy check compare against.
                                        triangle55_5.Top = ctrl.Top - 53
                                        triangle55_5.Left = ctrl.Left
                                        triangle55_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' After snapping above, a neighbour exactly 30 units to the left is read through its
            ' "d" key (couleur 3 or 4) into chiffre3d, and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle55_5.Left - 30 = ctrl2.Left) And (triangle55_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 units to the right is read through its "g" key (couleur 2 or
            ' 4) into chiffre3g. It sets the same trd3 flag as the check for a neighbour on the
            ' left.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle55_5.Left + 30 = ctrl3.Left) And (triangle55_5.Top = ctrl3.Top) Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for the upward attempt, with the same rule as the other two.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Result form for the upward placement. Row 1 pairs chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim resultat As New calculseul
                resultat.Show()
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2h
                    resultat.chiffre2.Text = chiffre1b
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = ":"
                End If
                ' When trd3 is set, row 2 pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked and disabled, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If
                ' Prefixes are added for the rows present in the upward attempt.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A drop that passed every check with any of the three snaps adds one to compteurtriangle,
        ' and the new total is shown in compteur. Rejected drops leave earlier through Exit Sub
        ' and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no fixed piece at all is sent back to triangle55_2's position
        ' without opening a result form.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_5.Top = triangle55_2.Top
            triangle55_5.Left = triangle55_2.Left
        End If

    End Sub

End Class
