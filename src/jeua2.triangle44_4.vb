' Decides where the dragged triangle44_4 control lands when a mouse button is released over it,
' and which arithmetic exercise to open. It tries up to three ways of attaching the piece to an
' already placed, disabled triangle on Panel1: to its right, to its left, or 53 px below it. Each
' way is tried only if the earlier ones did not snap. After a snap, the code looks up colour codes
' and numbers for the attached side and the two other sides, using couleur_triangle and chiffrage
' through the shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb. It rejects
' the drop if a side does not match or the spot is already taken. On success it fills a new
' calculseul form with one to three operand pairs and increments the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every release runs the whole procedure, and its only state is in form-level fields. A
    ''' rejected drop returns the control to triangle44_1's position and leaves via Exit Sub before
    ''' the counter is touched, so a failed attempt never counts and opens no calculseul form.
    ''' </summary>
    Private Sub triangle44_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_4.MouseUpEvent
        ' The placement checks below do not run after a right-click; they test only triangle44_4's
        ' position.
        If e.button = 2 Then
            ' A right-click swaps this control for triangle44_5 and stops at once, so no flag is
            ' reset, no position changes and the counter does not move.
            triangle44_4.Visible = False
            triangle44_5.Visible = True
            triangle44_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears _mouseDown. A release of any button other than 1 or 2
            ' skips this line but still runs every placement check below.
            _mouseDown = False
        End If


        ' These nine flags are cleared on every release. trg1, trg2 and trg3 record which of the
        ' three attachment attempts snapped, and they also keep the attempts exclusive. trd and
        ' trh with the same digit record whether the second and third neighbours matched, which
        ' decides the calculseul rows that are filled and whether the counter increments.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These fixed numbers are the operands this piece contributes. chiffre1g is paired with
        ' chiffre2d or chiffre3d, chiffre1d with chiffre3g, chiffre2g or chiffre4g, and chiffre1h
        ' with chiffre4b or chiffre2b, depending on which attempt snapped.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 6

        ' Builds the names triangle1_1 through triangle61_5 using only the odd suffixes 1, 3 and
        ' 5, which is 183 names in all. Each name is compared against every control in Panel1.
        ' Because the suffix is odd, triangle44_4 itself can never be a candidate in this scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Candidates must be disabled, which is the state this handler gives a
                        ' piece once it snaps. The piece's top must also lie above socle1 by more
                        ' than triangle1_1's height. For example, with socle1.Top = 500 and a
                        ' height of 53, Top must be under 447, otherwise nothing in this scan can
                        ' snap.
                        If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 skips the eight letters of "triangle" and keeps
                            ' the index part. For example, "triangle12_3" gives "12_3", so
                            ' couleur1 becomes "coul12_3d". The final letter selects which side's
                            ' entry couleur_triangle resolves into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop must fall within ±10 px of the slot 30 px to the right of
                            ' the candidate, at the same top. For example, a candidate at Left 100
                            ' and Top 200 with the piece dropped at (137, 195) gives differences
                            ' of 7 and -5, so the piece snaps to (130, 200).
                            If triangle44_4.Top - ctrl.top <= 10 And triangle44_4.Top - ctrl.top >= -10 And
                                triangle44_4.Left - (ctrl.left + 30) <= 10 And triangle44_4.Left - (ctrl.left + 30) >= -10 Then


                                ' On this side, only codes 2 and 4 let the piece attach. Any other
                                ' code sends it back to triangle44_1's spot and ends the handler
                                ' with no exercise and no count.
                                If couleur = 2 Or couleur = 4 Then 'rouge ou vert
                                    ' chiffrage reads the key in chiffre and leaves its result in
                                    ' chiffred. The value is copied into chiffre2d at once,
                                    ' because the next chiffrage call reuses the same output
                                    ' fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required. The neighbour and
                                    ' overlap scans that follow compare positions with exact
                                    ' equality, which only holds after this alignment.
                                    triangle44_4.Top = ctrl.top
                                    triangle44_4.Left = ctrl.left + 30
                                    ' Disabling marks the piece as placed. That is the same
                                    ' condition the scans test on other pieces, and it is why the
                                    ' later rejection branches set Enabled back to True.
                                    triangle44_4.Enabled = False

                                    trg1 = 1
                                Else

                                    ' Returning to triangle44_1's coordinates is how every
                                    ' rejection undoes a drop. Enabled is not changed on this
                                    ' path.
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If


                    End If


                Next

            Next
        Next


        ' The second neighbour is searched only after a right-side snap. It must sit exactly 30 px
        ' to the right of the piece's new position.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Uses the candidate's "g" entry, the side that faces the piece
                                ' when the candidate lies to its right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This is an exact test, with no tolerance. For example, with the
                                ' piece snapped at Left 130 and Top 200, the neighbour must be at
                                ' Left 160 and Top 200.
                                If triangle44_4.Left + 30 = ctrl2.left And triangle44_4.Top = ctrl2.top Then

                                    ' Codes 1 to 4 are all accepted here. Any other code rejects
                                    ' the whole drop even though the first side matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled here to be draggable again after being sent
                                        ' back.
                                        triangle44_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then

            ' The third neighbour must sit exactly 53 px above the piece at the same Left. For
            ' example, a piece at Top 200 needs a control at Top 147.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                ' Uses the candidate's "b" entry for the side that touches the
                                ' piece from above.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle44_4.Top - 53 = ctrl3.top And triangle44_4.Left = ctrl3.left Then

                                    ' For the upper neighbour, only codes 1 and 4 pass. Any other
                                    ' code rejects and resets the piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared with the second attempt's
                                        ' upper-neighbour check, which writes the same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        triangle44_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

        End If

        ' Checks for overlap among the even suffixes 2, 4 and 6, which include triangle44_4
        ' itself, hence the name exclusion. This runs whether or not a snap happened. A disabled
        ' piece at exactly the same coordinates rejects the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                ' Enabled is set before and after the move. On either path the
                                ' piece ends up enabled at triangle44_1's position.
                                triangle44_4.Enabled = True
                                triangle44_4.Top = triangle44_1.Top
                                triangle44_4.Left = triangle44_1.Left
                                triangle44_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful right-side snap. Its
            ' fields are filled after Show, so they appear once this handler returns.
            Dim F_calculseul = New calculseul
            F_calculseul.Show()

            ' The operation codes map as follows: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Any other value leaves row 1 with its designer contents.
            If operation = 1 Then

                F_calculseul.chiffre1.Text = chiffre2d
                F_calculseul.chiffre2.Text = chiffre1g
                F_calculseul.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For subtraction and division, the larger operand goes first. For example, with
                ' chiffre2d = 5 and chiffre1g = 3 the row reads 5 - 3, and with chiffre2d = 1 it
                ' reads 3 - 1. Equal values take the Else order.
                If chiffre2d > chiffre1g Then

                    F_calculseul.chiffre1.Text = chiffre2d
                    F_calculseul.chiffre2.Text = chiffre1g
                Else
                    F_calculseul.chiffre1.Text = chiffre1g
                    F_calculseul.chiffre2.Text = chiffre2d
                End If
                F_calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, 0.3
                ' gives 1.6, so 1 keeps the order, while 0.8 gives 2.6, so 2 swaps the factors.
                ' Randomize reseeds the generator first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    F_calculseul.chiffre1.Text = chiffre2d
                    F_calculseul.chiffre2.Text = chiffre1g

                Else

                    F_calculseul.chiffre1.Text = chiffre1g
                    F_calculseul.chiffre2.Text = chiffre2d
                End If

                F_calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then

                    F_calculseul.chiffre1.Text = chiffre2d
                    F_calculseul.chiffre2.Text = chiffre1g
                Else
                    F_calculseul.chiffre1.Text = chiffre1g
                    F_calculseul.chiffre2.Text = chiffre2d
                End If

                F_calculseul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's number with chiffre1d, using the same operator
            ' rules as row 1.
            If trd1 = 1 Then


                If operation = 1 Then

                    F_calculseul.chiffre3.Text = chiffre3g
                    F_calculseul.chiffre4.Text = chiffre1d
                    F_calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        F_calculseul.chiffre3.Text = chiffre3g
                        F_calculseul.chiffre4.Text = chiffre1d
                    Else
                        F_calculseul.chiffre3.Text = chiffre1d
                        F_calculseul.chiffre4.Text = chiffre3g
                    End If
                    F_calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        F_calculseul.chiffre3.Text = chiffre3g
                        F_calculseul.chiffre4.Text = chiffre1d

                    Else

                        F_calculseul.chiffre3.Text = chiffre1d
                        F_calculseul.chiffre4.Text = chiffre3g
                    End If

                    F_calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        F_calculseul.chiffre3.Text = chiffre3g
                        F_calculseul.chiffre4.Text = chiffre1d
                    Else
                        F_calculseul.chiffre3.Text = chiffre1d
                        F_calculseul.chiffre4.Text = chiffre3g
                    End If

                    F_calculseul.signe2.Text = ":"

                End If

            End If


            ' Row 3 pairs the upper neighbour's number with chiffre1h, again with the larger
            ' operand first for "-" and ":" and a random order for "x".
            If trh1 = 1 Then

                If operation = 1 Then

                    F_calculseul.chiffre5.Text = chiffre4b
                    F_calculseul.chiffre6.Text = chiffre1h
                    F_calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then

                        F_calculseul.chiffre5.Text = chiffre4b
                        F_calculseul.chiffre6.Text = chiffre1h
                    Else
                        F_calculseul.chiffre5.Text = chiffre1h
                        F_calculseul.chiffre6.Text = chiffre4b
                    End If
                    F_calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        F_calculseul.chiffre5.Text = chiffre4b
                        F_calculseul.chiffre6.Text = chiffre1h

                    Else
                        F_calculseul.chiffre5.Text = chiffre1h
                        F_calculseul.chiffre6.Text = chiffre4b
                    End If

                    F_calculseul.signe3.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then

                        F_calculseul.chiffre5.Text = chiffre4b
                        F_calculseul.chiffre6.Text = chiffre1h
                    Else
                        F_calculseul.chiffre5.Text = chiffre1h
                        F_calculseul.chiffre6.Text = chiffre4b
                    End If
                    F_calculseul.signe3.Text = ":"

                End If


            End If


            ' A side with no matched neighbour gets "/" in both operand boxes and its answer box
            ' is disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                F_calculseul.chiffre3.Text = "/"
                F_calculseul.chiffre4.Text = "/"
                F_calculseul.resultat2.Text = "/"
                F_calculseul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                F_calculseul.chiffre5.Text = "/"
                F_calculseul.chiffre6.Text = "/"
                F_calculseul.resultat3.Text = "/"
                F_calculseul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. In that case the
            ' single row 1 result stands alone.
            If trd1 = 0 And trh1 = 0 Then
                F_calculseul.total.Text = "/"
                F_calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each present row's operand labels are prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 are labelled only if their neighbour
            ' matched.
            If chiffremultiple = 1 Then

                F_calculseul.m1.text = nombrechiffre & " x"
                F_calculseul.m2.text = nombrechiffre & " x"
                If trd1 = 1 Then
                    F_calculseul.m3.text = nombrechiffre & " x"
                    F_calculseul.m4.text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    F_calculseul.m5.text = nombrechiffre & " x"
                    F_calculseul.m6.text = nombrechiffre & " x"
                End If
            End If

        End If

        'deuxième triangle

        If trg1 = 0 Then

            ' This second attempt runs only when the right-side attempt did not snap. It looks for
            ' a slot 30 px to the left of a placed candidate and uses the same name scan and
            ' height gate.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Uses the candidate's "g" entry, because this time the piece sits
                                ' on that candidate's "g" side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, a candidate at Left 100 gives a target Left of 70.
                                ' A drop at Left 64 (difference -6) with a matching top within 10
                                ' px snaps to Left 70.
                                If triangle44_4.Top - ctrl.top <= 10 And triangle44_4.Top - ctrl.top >= -10 And
                                    triangle44_4.Left - (ctrl.left - 30) <= 10 And triangle44_4.Left - (ctrl.left - 30) >= -10 Then

                                    ' Codes 1 to 4 are accepted. A snap also sets the shared field
                                    ' gauche to 1, which this handler does not read.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_4.Top = ctrl.top
                                        triangle44_4.Left = ctrl.left - 30
                                        triangle44_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If


                    Next

                Next
            Next

            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    ' After a left-side snap, the other horizontal neighbour is
                                    ' checked through its "d" entry.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The neighbour must sit exactly 30 px left of the piece. For
                                    ' example, a piece at 70 needs a control at Left 40 and the
                                    ' same Top.
                                    If triangle44_4.Left - 30 = ctrl2.left And triangle44_4.Top = ctrl2.top Then

                                        ' This neighbour passes only with code 2 or 4. Otherwise
                                        ' the piece is re-enabled and sent back.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If


            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' This check is identical to the first attempt's
                                    ' upper-neighbour test, and its result also goes into
                                    ' chiffre4b.
                                    If triangle44_4.Top - 53 = ctrl3.top And triangle44_4.Left = ctrl3.left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same exact-overlap rejection as above, repeated because this attempt may have moved
            ' the piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = True
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next


            If trg2 = 1 Then

                ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and
                ' row 3 pairs chiffre4b with chiffre1h. All rows use the same operator and
                ' ordering rules as in the first attempt.
                Dim F_calculseul = New calculseul
                F_calculseul.Show()

                If operation = 1 Then

                    F_calculseul.chiffre1.Text = chiffre2g
                    F_calculseul.chiffre2.Text = chiffre1d
                    F_calculseul.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then

                        F_calculseul.chiffre1.Text = chiffre2g
                        F_calculseul.chiffre2.Text = chiffre1d

                    Else

                        F_calculseul.chiffre1.Text = chiffre1d
                        F_calculseul.chiffre2.Text = chiffre2g
                    End If
                    F_calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        F_calculseul.chiffre1.Text = chiffre2g
                        F_calculseul.chiffre2.Text = chiffre1d

                    Else
                        F_calculseul.chiffre1.Text = chiffre1d
                        F_calculseul.chiffre2.Text = chiffre2g

                    End If
                    F_calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then

                        F_calculseul.chiffre1.Text = chiffre2g
                        F_calculseul.chiffre2.Text = chiffre1d

                    Else
                        F_calculseul.chiffre1.Text = chiffre1d
                        F_calculseul.chiffre2.Text = chiffre2g
                    End If

                    F_calculseul.signe1.Text = ":"

                End If


                ' Row 2 is filled only if the left neighbour matched. Otherwise it falls through
                ' to the "/" block below.
                If trd2 = 1 Then

                    If operation = 1 Then

                        F_calculseul.chiffre3.Text = chiffre3d
                        F_calculseul.chiffre4.Text = chiffre1g
                        F_calculseul.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g
                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d

                        End If

                        F_calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g

                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d

                        End If
                        F_calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g
                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d

                        End If

                        F_calculseul.signe2.Text = ":"

                    End If


                End If


                ' Row 3 is filled only if the upper neighbour matched.
                If trh2 = 1 Then


                    If operation = 1 Then

                        F_calculseul.chiffre5.Text = chiffre4b
                        F_calculseul.chiffre6.Text = chiffre1h
                        F_calculseul.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            F_calculseul.chiffre5.Text = chiffre4b
                            F_calculseul.chiffre6.Text = chiffre1h
                        Else

                            F_calculseul.chiffre5.Text = chiffre1h
                            F_calculseul.chiffre6.Text = chiffre4b

                        End If
                        F_calculseul.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            F_calculseul.chiffre5.Text = chiffre4b
                            F_calculseul.chiffre6.Text = chiffre1h
                        Else

                            F_calculseul.chiffre5.Text = chiffre1h
                            F_calculseul.chiffre6.Text = chiffre4b

                        End If

                        F_calculseul.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then

                            F_calculseul.chiffre5.Text = chiffre4b
                            F_calculseul.chiffre6.Text = chiffre1h
                        Else

                            F_calculseul.chiffre5.Text = chiffre1h
                            F_calculseul.chiffre6.Text = chiffre4b

                        End If
                        F_calculseul.signe3.Text = ":"

                    End If


                End If

                ' Rows without a matched neighbour are blanked with "/" and their answer boxes
                ' disabled, as in the first attempt.
                If trd2 = 0 Then
                    F_calculseul.chiffre3.Text = "/"
                    F_calculseul.chiffre4.Text = "/"
                    F_calculseul.resultat2.Text = "/"
                    F_calculseul.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    F_calculseul.chiffre5.Text = "/"
                    F_calculseul.chiffre6.Text = "/"
                    F_calculseul.resultat3.Text = "/"
                    F_calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    F_calculseul.total.Text = "/"
                    F_calculseul.total.Enabled = False
                End If

                ' Prefixes the labels with nombrechiffre for the rows shown when chiffremultiple
                ' is 1.
                If chiffremultiple = 1 Then

                    F_calculseul.m1.text = nombrechiffre & " x"
                    F_calculseul.m2.text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        F_calculseul.m3.text = nombrechiffre & " x"
                        F_calculseul.m4.text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        F_calculseul.m5.text = nombrechiffre & " x"
                        F_calculseul.m6.text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If


        '3ème travail
        If trg1 = 0 And trg2 = 0 Then

            ' This third attempt is reached only when neither horizontal attempt snapped. It
            ' places the piece 53 px below a candidate at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Uses the candidate's "b" entry for the side it presents
                                ' downward.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is ±10 px around Top = candidate top + 53. For
                                ' example, a candidate at Top 147 and a drop at Top 205 give 205 -
                                ' 147 - 53 = 5, which is inside the window, so the piece snaps to
                                ' 200.
                                If triangle44_4.Top - ctrl.top - 53 <= 10 And triangle44_4.Top - ctrl.top - 53 >= -10 And
                                    triangle44_4.Left - ctrl.left <= 10 And triangle44_4.Left - ctrl.left >= -10 Then

                                    ' Only codes 1 and 4 allow attaching below. Other codes reset
                                    ' the piece and end the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The number read from the candidate's "b" side becomes
                                        ' the row 1 operand, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle44_4.Top = ctrl.top + 53
                                        triangle44_4.Left = ctrl.left
                                        triangle44_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub
                                    End If


                                End If

                            End If


                        End If


                    Next

                Next
            Next

            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    ' Once the piece hangs below, its left neighbour must sit
                                    ' exactly 30 px to the left and is read through its "d" entry.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_4.Left - 30 = ctrl2.left And triangle44_4.Top = ctrl2.top Then

                                        ' Codes 2 and 4 pass. Other codes re-enable and return the
                                        ' piece.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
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
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    ' The right neighbour must sit exactly 30 px to the right and
                                    ' is read through its "g" entry.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle44_4.Left + 30 = ctrl3.left And triangle44_4.Top = ctrl3.top Then

                                        ' Any code from 1 to 4 passes. Its number goes into
                                        ' chiffre4g for row 3.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' Rejects the drop when a disabled even-suffix piece other than triangle44_4 already
            ' occupies exactly this position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = True
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then

                ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and
                ' row 3 pairs chiffre4g with chiffre1d.
                Dim F_calculseul = New calculseul
                F_calculseul.Show()

                If operation = 1 Then

                    F_calculseul.chiffre1.Text = chiffre2b
                    F_calculseul.chiffre2.Text = chiffre1h
                    F_calculseul.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then

                        F_calculseul.chiffre1.Text = chiffre2b
                        F_calculseul.chiffre2.Text = chiffre1h
                    Else
                        F_calculseul.chiffre1.Text = chiffre1h
                        F_calculseul.chiffre2.Text = chiffre2b
                    End If
                    F_calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        F_calculseul.chiffre1.Text = chiffre2b
                        F_calculseul.chiffre2.Text = chiffre1h

                    Else
                        F_calculseul.chiffre1.Text = chiffre1h
                        F_calculseul.chiffre2.Text = chiffre2b
                    End If
                    F_calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then

                        F_calculseul.chiffre1.Text = chiffre2b
                        F_calculseul.chiffre2.Text = chiffre1h
                    Else
                        F_calculseul.chiffre1.Text = chiffre1h
                        F_calculseul.chiffre2.Text = chiffre2b
                    End If

                    F_calculseul.signe1.Text = ":"

                End If


                ' Row 2 is filled only when the left neighbour matched in this attempt.
                If trd3 = 1 Then


                    If operation = 1 Then

                        F_calculseul.chiffre3.Text = chiffre3d
                        F_calculseul.chiffre4.Text = chiffre1g
                        F_calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g
                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d
                        End If
                        F_calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g

                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d
                        End If

                        F_calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then

                            F_calculseul.chiffre3.Text = chiffre3d
                            F_calculseul.chiffre4.Text = chiffre1g
                        Else
                            F_calculseul.chiffre3.Text = chiffre1g
                            F_calculseul.chiffre4.Text = chiffre3d
                        End If

                        F_calculseul.signe2.Text = ":"

                    End If


                End If


                ' Row 3 is filled only when the right neighbour matched in this attempt.
                If trh3 = 1 Then


                    If operation = 1 Then

                        F_calculseul.chiffre5.Text = chiffre4g
                        F_calculseul.chiffre6.Text = chiffre1d
                        F_calculseul.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            F_calculseul.chiffre5.Text = chiffre4g
                            F_calculseul.chiffre6.Text = chiffre1d
                        Else
                            F_calculseul.chiffre5.Text = chiffre1d
                            F_calculseul.chiffre6.Text = chiffre4g
                        End If
                        F_calculseul.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            F_calculseul.chiffre5.Text = chiffre4g
                            F_calculseul.chiffre6.Text = chiffre1d

                        Else
                            F_calculseul.chiffre5.Text = chiffre1d
                            F_calculseul.chiffre6.Text = chiffre4g
                        End If

                        F_calculseul.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then

                            F_calculseul.chiffre5.Text = chiffre4g
                            F_calculseul.chiffre6.Text = chiffre1d
                        Else
                            F_calculseul.chiffre5.Text = chiffre1d
                            F_calculseul.chiffre6.Text = chiffre4g
                        End If
                        F_calculseul.signe3.Text = ":"

                    End If
                End If


                ' Missing rows get "/" and disabled answer boxes, and the total is disabled only
                ' when both extra rows are missing.
                If trd3 = 0 Then
                    F_calculseul.chiffre3.Text = "/"
                    F_calculseul.chiffre4.Text = "/"
                    F_calculseul.resultat2.Text = "/"
                    F_calculseul.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    F_calculseul.chiffre5.Text = "/"
                    F_calculseul.chiffre6.Text = "/"
                    F_calculseul.resultat3.Text = "/"
                    F_calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    F_calculseul.total.Text = "/"
                    F_calculseul.total.Enabled = False
                End If

                ' Applies the nombrechiffre prefixes to the rows shown when chiffremultiple is 1.
                If chiffremultiple = 1 Then

                    F_calculseul.m1.text = nombrechiffre & " x"
                    F_calculseul.m2.text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        F_calculseul.m3.text = nombrechiffre & " x"
                        F_calculseul.m4.text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        F_calculseul.m5.text = nombrechiffre & " x"
                        F_calculseul.m6.text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        ' No snap means the drop was below the height gate or outside every window. The piece
        ' returns to triangle44_1's position, and Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_4.Top = triangle44_1.Top
            triangle44_4.Left = triangle44_1.Left

        End If

        'la fin

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter is reached only by a successful snap that passed every neighbour and
            ' overlap check, because each rejection leaves through Exit Sub first. It increases by
            ' one per such release and is shown in compteur.
            compteurtriangle += 1

            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
