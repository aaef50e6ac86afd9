' Handles the release of a dragged triangle piece, triangle16_2, on the Panel1 board. It tries to
' snap the piece against a triangle already placed there, checks that every touching edge has an
' accepted colour, and then opens a calculseul form with one arithmetic row per touching edge.
' Three placements are tried in a fixed order: the piece to the right of a target, then to its
' left, then below it. Each later placement runs only when the earlier ones did not snap. Every
' lookup walks names of the form "triangle<n>_<k>" and treats a disabled control as a piece
' already fixed on the board. Data passes through class-level variables: couleur1 and chiffre are
' set before each call to couleur_triangle or chiffrage, couleur and the chiffre values are read
' right after, and the tr flags carry the outcome of each edge check.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A right click swaps the piece for triangle16_3 and stops, so that click neither snaps nor
    ''' counts. Any other button runs the full placement check. compteur rises by one only when a
    ''' placement holds and no early Exit Sub has run.
    ''' </summary>
    Private Sub triangle16_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_2.MouseUpEvent
        'triangle2 :

        If e.button = 2 Then
            ' Only visibility changes here; triangle16_3 is not moved to where triangle16_2 was
            ' released. BringToFront draws it above any overlapping picture control.
            triangle16_2.Visible = False
            triangle16_3.Visible = True
            triangle16_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears the drag state kept in _mouseDown; other buttons still
            ' run the snap logic with _mouseDown left as it was.
            _mouseDown = False
        End If

        ' The nine flags record, for placements 1 to 3, which of the three edge checks matched.
        ' They are not declared in this method, so they keep their values between calls. Clearing
        ' them first keeps a previous drop from making this one look snapped.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers: 5 on its g edge, 8 on its d edge and 2 on its h
        ' edge. Each exercise row pairs one of them with the number read from the touching edge of
        ' a neighbour. For example, the first placement pairs chiffre2d with chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 2

        ' First placement: find a fixed target whose d edge meets the piece's g edge, with the
        ' piece 30 pixels to the right of the target at the same height. Only the odd suffixes 1,
        ' 3 and 5 are built, for numbers 1 to 61, which gives up to 183 names. Panel1.Controls is
        ' walked once per name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already fixed on the board, and this
                        ' method disables triangle16_2 itself when it snaps. The Top test allows a
                        ' snap only while the piece is higher than socle1.Top minus triangle1_1's
                        ' height.
                        If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' rest, so "triangle7_3" gives "coul7_3d". Asking for 12 characters
                            ' just returns whatever remains.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 names the target edge. After this call, couleur is read to
                            ' decide whether that edge accepts the piece.
                            couleur_triangle()
                            ' The piece must lie within 10 pixels, on both axes, of the spot
                            ' (ctrl.Top, ctrl.Left + 30). Example: a target at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5.
                            ' Both are in range, so the piece snaps to Left 230, Top 100.
                            If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left + 30) <= 10 And triangle16_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d edge accepts colour 1 or 4. Later checks accept 3 or 4 on g
                                ' edges and 2 or 4 on b edges, so 4 is the value every edge
                                ' accepts.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1. After chiffrage,
                                    ' chiffred is read as the number on that edge.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The scan goes on after a snap. A later target also within
                                    ' range would move the piece again and overwrite chiffre2d, so
                                    ' the last match in loop order wins.
                                    triangle16_2.Top = ctrl.Top
                                    triangle16_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same signal the
                                    ' scans use for other pieces. The neighbour checks below
                                    ' compare against these snapped coordinates.
                                    triangle16_2.Enabled = False
                                    trg1 = 1
                                Else
                                    'triangle16_2 à sa place de départ'
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    ' A colour mismatch sends the piece back to triangle16_1's
                                    ' spot and ends the handler, so no form opens and the counter
                                    ' stays as it is. Enabled is not touched in this branch.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second edge: look for a fixed triangle exactly 30 pixels to the right at the same Top.
        ' The match must be exact, not within 10 pixels, because the piece's position now comes
        ' from a snapped target.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces the piece's d edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle16_2.Left + 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                    ' A g edge accepts colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d = 8 in the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'triangle_2 à sa place de départ'
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        ' Re-enabling is needed here because the first edge
                                        ' already disabled the piece. A mismatch on this edge
                                        ' undoes the whole placement, including the first edge
                                        ' that did match.
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a fixed triangle exactly 53 pixels above, with the same Left. 53 is the
        ' vertical step between rows used throughout this method.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                    ' A b edge accepts colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h = 2 in the third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        'triangle_2 à sa place départ'
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        ' As for the second edge, the piece goes home enabled, and
                                        ' nothing from the matched edges is shown.
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a fixed even-suffixed triangle (suffix 2, 4 or 6) at exactly the piece's
        ' position blocks it. This check runs whether or not the first placement snapped. The Name
        ' test stops the piece from matching itself, since it also has an even suffix and is
        ' disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                ' The piece goes home enabled and the handler returns before any
                                ' form opens or the counter moves.
                                triangle16_2.Enabled = True
                                triangle16_2.Top = triangle16_1.Top
                                triangle16_2.Left = triangle16_1.Left
                                triangle16_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown on every successful drop, and its fields are
        ' filled after Show.
        If trg1 = 1 Then
            Dim resultat As New calculseul
            resultat.Show()
            ' operation picks the exercise. With 1 the row is a sum, written as neighbour number +
            ' piece number.
            If operation = 1 Then ' addition
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' For subtraction, the value that compares greater is written first. With
                ' chiffre2d = 3 and chiffre1g = 5 the row reads 5 - 3. On a tie the else branch
                ' puts chiffre1g first, which shows the same digits anyway.
                If chiffre2d > chiffre1g Then

                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. It only decides which factor is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g

                Else
                    ' With mul = 2 the piece's own number is written first.
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division uses the same greater-first order as subtraction, so 8 and 2 give 8 :
                ' 2. Whether the quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the second edge matched; otherwise it is marked with "/"
            ' further down.
            If trd1 = 1 Then
                If operation = 1 Then ' addition
                    ' The neighbour's number comes first in the sum, matching the order of row 1.
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then

                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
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
            ' Row 3 pairs the neighbour's b edge above with the piece's h edge.
            If trh1 = 1 Then
                If operation = 1 Then ' addition
                    resultat.chiffre5.Text = chiffre4b
                    resultat.chiffre6.Text = chiffre1h
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre4b > chiffre1h Then

                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b

                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If

            ' Rows with no match show "/" and their answer boxes are disabled, so only matched
            ' edges can be answered.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If

            ' Row 3 is emptied the same way when the edge above found no match.
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' With only the first edge matched there is nothing to combine, so the total box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' ajout du "x" suite  à un chiffre multiple'

            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed
                ' by " x". With nombrechiffre = 3, for example, the labels read "3 x". Rows 2 and
                ' 3 get the prefix only when they are filled.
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
        'deuxiéme triangle :

        If trg1 = 0 Then



            ' Second placement, tried only when the first did not snap. The piece sits 30 pixels
            ' to the left of the target, so its d edge meets the target's g edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, now centred on (ctrl.Top,
                                ' ctrl.Left - 30). A target at Left 200 gives a snap spot at Left
                                ' 170.
                                If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left - 30) <= 10 And triangle16_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_2.Top = ctrl.Top
                                        triangle16_2.Left = ctrl.Left - 30
                                        triangle16_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not read in
                                        ' this method.
                                        gauche = 1
                                    Else
                                        'triangle16_2 à sa place de départ'
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second edge here is a fixed triangle exactly 30 pixels to the left, whose d edge
            ' must be colour 1 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'triangle_2 à sa place de départ'
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            ' The piece was disabled by the snap above, so it is
                                            ' re-enabled before returning home.
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge is checked as in the first placement: 53 pixels above, b edge colour
            ' 2 or 4, writing chiffre4b and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'triangle_2 à sa place départ'
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as before, now against the second placement's position or the
            ' unsnapped drop point.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                    triangle16_2.Enabled = True
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then

                ' Rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
                ' chiffre1h. The piece's g and d numbers swap roles compared with the first
                ' placement.
                Dim resultat As New calculseul
                resultat.Show()
                If operation = 1 Then ' addition
                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    ' Greater-first order again, e.g. chiffre2g = 9 against chiffre1d = 8 reads 9
                    ' - 8.
                    If chiffre2g > chiffre1d Then

                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = ":"
                End If
                ' Row 2 is present only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then ' addition
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then

                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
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
                ' Row 3 is built exactly as in the first placement, because the edge above is
                ' checked the same way.
                If trh2 = 1 Then
                    If operation = 1 Then ' addition
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4b > chiffre1h Then

                            resultat.chiffre5.Text = chiffre4b
                            resultat.chiffre6.Text = chiffre1h
                        Else
                            resultat.chiffre5.Text = chiffre1h
                            resultat.chiffre6.Text = chiffre4b

                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4b
                            resultat.chiffre6.Text = chiffre1h
                        Else
                            resultat.chiffre5.Text = chiffre1h
                            resultat.chiffre6.Text = chiffre4b
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4b > chiffre1h Then
                            resultat.chiffre5.Text = chiffre4b
                            resultat.chiffre6.Text = chiffre1h
                        Else
                            resultat.chiffre5.Text = chiffre1h
                            resultat.chiffre6.Text = chiffre4b
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are marked and their answer boxes disabled, as before.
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
                ' ajout "x" à un chiffre multiple'
                If chiffremultiple = 1 Then

                    ' The " x" prefix marks every operand of the filled rows.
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

            ' troisième triangle '


            If trg1 = 0 And trg2 = 0 Then

                ' Third placement, tried only when neither side placement snapped. The piece sits
                ' 53 pixels below the target with the same Left, so the piece's h edge meets the
                ' target's b edge.
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The window centres on (ctrl.Top + 53, ctrl.Left). With the
                                    ' target at Top 100, Left 200, a drop at Top 160, Left 195
                                    ' gives 160 - 100 - 53 = 7 and -5, so the piece snaps to Top
                                    ' 153, Left 200.
                                    If triangle16_2.Top - ctrl.Top - 53 <= 10 And triangle16_2.Top - ctrl.Top - 53 >= -10 And triangle16_2.Left - ctrl.Left <= 10 And triangle16_2.Left - ctrl.Left >= -10 Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            triangle16_2.Top = ctrl.Top + 53
                                            triangle16_2.Left = ctrl.Left
                                            triangle16_2.Enabled = False
                                            trg3 = 1
                                        Else
                                            'triangle16_2 à sa place de départ'
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' The second edge is a fixed triangle 30 pixels to the left (d edge, colour 1 or
                ' 4), stored in chiffre3d. The second placement writes the same variable, but only
                ' one placement runs per drop, so their values do not mix.
                If trg3 = 1 Then


                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                'triangle_2 à sa place de départ'
                                                triangle16_2.Top = triangle16_1.Top
                                                triangle16_2.Left = triangle16_1.Left
                                                triangle16_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' The third edge here is on the right side, 30 pixels across (g edge, colour 3 or
                ' 4), stored in chiffre4g with flag trh3. The other placements check the edge
                ' above instead.
                If trg3 = 1 Then

                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle16_2.Left + 30 = ctrl3.Left And triangle16_2.Top = ctrl3.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                'triangle_2 à sa place départ'
                                                triangle16_2.Top = triangle16_1.Top
                                                triangle16_2.Left = triangle16_1.Left
                                                triangle16_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If


                ' Overlap check for the position from the third placement.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then

                                    If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                        triangle16_2.Enabled = True
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                If trg3 = 1 Then

                    ' Rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
                    ' with chiffre1d.
                    Dim resultat As New calculseul
                    resultat.Show()
                    If operation = 1 Then ' addition
                        resultat.chiffre1.Text = chiffre2b
                        resultat.chiffre2.Text = chiffre1h
                        resultat.signe1.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre2b > chiffre1h Then

                            resultat.chiffre1.Text = chiffre2b
                            resultat.chiffre2.Text = chiffre1h
                        Else
                            resultat.chiffre1.Text = chiffre1h
                            resultat.chiffre2.Text = chiffre2b
                        End If
                        resultat.signe1.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat.chiffre1.Text = chiffre2b
                            resultat.chiffre2.Text = chiffre1h
                        Else
                            resultat.chiffre1.Text = chiffre1h
                            resultat.chiffre2.Text = chiffre2b
                        End If
                        resultat.signe1.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre2b > chiffre1h Then
                            resultat.chiffre1.Text = chiffre2b
                            resultat.chiffre2.Text = chiffre1h
                        Else
                            resultat.chiffre1.Text = chiffre1h
                            resultat.chiffre2.Text = chiffre2b
                        End If
                        resultat.signe1.Text = ":"
                    End If
                    ' Row 2 uses the left-hand neighbour found for this placement.
                    If trd3 = 1 Then
                        If operation = 1 Then ' addition
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                            resultat.signe2.Text = "+"
                        ElseIf operation = 2 Then 'soustraction
                            If chiffre3d > chiffre1g Then
                                resultat.chiffre3.Text = chiffre3d
                                resultat.chiffre4.Text = chiffre1g
                            Else
                                resultat.chiffre3.Text = chiffre1g
                                resultat.chiffre4.Text = chiffre3d
                            End If
                            resultat.signe2.Text = "-"
                        ElseIf operation = 3 Then 'multiplication
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                resultat.chiffre3.Text = chiffre3d
                                resultat.chiffre4.Text = chiffre1g
                            Else
                                resultat.chiffre3.Text = chiffre1g
                                resultat.chiffre4.Text = chiffre3d
                            End If
                            resultat.signe2.Text = "x"
                        ElseIf operation = 4 Then 'division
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
                    ' Row 3 uses the right-hand neighbour instead of one above.
                    If trh3 = 1 Then
                        If operation = 1 Then ' addition
                            resultat.chiffre5.Text = chiffre4g
                            resultat.chiffre6.Text = chiffre1d
                            resultat.signe3.Text = "+"
                        ElseIf operation = 2 Then 'soustraction
                            If chiffre4g > chiffre1d Then

                                resultat.chiffre5.Text = chiffre4g
                                resultat.chiffre6.Text = chiffre1d
                            Else
                                resultat.chiffre5.Text = chiffre1d
                                resultat.chiffre6.Text = chiffre4g
                            End If
                            resultat.signe3.Text = "-"
                        ElseIf operation = 3 Then 'multiplication
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                resultat.chiffre5.Text = chiffre4g
                                resultat.chiffre6.Text = chiffre1d
                            Else
                                resultat.chiffre5.Text = chiffre1d
                                resultat.chiffre6.Text = chiffre4g
                            End If
                            resultat.signe3.Text = "x"
                        ElseIf operation = 4 Then 'division
                            If chiffre4g > chiffre1d Then
                                resultat.chiffre5.Text = chiffre4g
                                resultat.chiffre6.Text = chiffre1d
                            Else
                                resultat.chiffre5.Text = chiffre1d
                                resultat.chiffre6.Text = chiffre4g
                            End If
                            resultat.signe3.Text = ":"
                        End If
                    End If
                    ' Missing rows are marked with "/" and their answer boxes disabled, as in the
                    ' other placements.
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
                    ' ajout du "x" pour un chiffre multiple'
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

            ' If no placement snapped, the piece goes back to triangle16_1's spot. Its Enabled
            ' state is not changed on this path.
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                triangle16_2.Top = triangle16_1.Top
                triangle16_2.Left = triangle16_1.Left
            End If
        End If
        ' Counts each drop that ends with the piece placed. compteurtriangle is not declared in
        ' this method, so the count builds up across calls, and compteur shows it as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
