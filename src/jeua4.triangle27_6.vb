' Handles the release of the draggable piece triangle27_6 on Panel1. A right click swaps it for
' triangle27_1. Any other release tries to snap it next to a placed piece, meaning a disabled
' control whose name ends in an odd suffix. Three snap attempts run in a fixed order: this piece
' 30 units right of a placed piece, then 30 units left, then 53 units below, and each later
' attempt runs only if every earlier one found nothing. After a snap, the other sides are checked
' for placed neighbours; any refused colour, or overlap with a placed even-suffixed piece, sends
' the piece back to triangle27_1's position and ends the handler. A successful snap opens a
' calculseul form with one line per touching edge, pairing the neighbour's number with this
' piece's fixed edge number. Helpers are driven through form fields: couleur1 or chiffre is set
' just before each call to couleur_triangle or chiffrage, and couleur, chiffred, chiffreg or
' chiffreb is read just after.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece, whether or not it was dragged, so a plain click
    ''' also goes through the placement search from wherever the piece currently sits.
    ''' </summary>
    Private Sub triangle27_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_6.MouseUpEvent

        ' A right click swaps this piece for triangle27_1 and brings that one to the front. The
        ' handler leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle27_6.Visible = False
            triangle27_1.Visible = True
            ' Bringing triangle27_1 to the front keeps the newly shown piece above any overlapping
            ' controls in the panel's drawing order.
            triangle27_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any other button value besides 2
        ' skips this and still falls through to the placement search below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' The nine contact flags are form fields that still hold the previous drop's results, so
        ' they are cleared on every release. trgN marks an anchor found by attempt N; trdN and
        ' trhN mark the two extra contacts checked after that anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers for its g, d and h edges. Each is paired with the edge it
        ' touches: g with a neighbour's d key, d with a neighbour's g key, h with a neighbour's b
        ' key.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 4

        ' Attempt 1 builds every name from triangle1_1 to triangle61_5 with odd suffixes only, 183
        ' names. For each name it walks all of Panel1's controls to find the match, so a name with
        ' no control is skipped silently. Only disabled controls count, since disabling is how a
        ' piece is marked as placed.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3". Mid from character 9 drops
                ' the eight letters of "triangle" and yields "12_3", so the key built below is
                ' "coul12_3d".
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height guard refuses any anchor while this piece's Top is at or
                        ' below socle1.Top minus one piece height (triangle1_1.Height). A piece
                        ' dropped that low never snaps, and with no anchor it is sent home at the
                        ' end of the handler.
                        If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every placed candidate before the
                            ' position test, so when the test passes, the couleur read next
                            ' belongs to the key built for this same candidate.
                            couleur_triangle()
                            ' Accepts a release within 10 units either way of the slot with the
                            ' candidate's Top and a Left 30 larger. Example: a candidate at Left
                            ' 200, Top 100 and a release at Left 236, Top 94 give 6 and -6, both
                            ' in range, so the piece snaps to Left 230, Top 100.
                            If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left + 30) <= 10 And triangle27_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 2 or 4 accepts the candidate's d edge. Any other value
                                ' sends the piece back to triangle27_1's spot and ends the
                                ' handler, with no form and no count.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage receives the same key that was used for the colour
                                    ' lookup. The code then takes chiffred as the anchor's number,
                                    ' which becomes the first operand of the form's line one.
                                    chiffrage()
                                    chiffre2d = (chiffred)
                                    ' Snapping copies the candidate's exact coordinates plus the
                                    ' fixed offset. That exact alignment is what lets the later
                                    ' contact searches compare with plain equality instead of a
                                    ' tolerance.
                                    triangle27_6.Top = ctrl.Top
                                    triangle27_6.Left = ctrl.Left + 30
                                    ' Once disabled, this piece itself passes the placed test used
                                    ' by the scans. The loop does not stop after a snap, so any
                                    ' further candidates are compared against the snapped
                                    ' position.
                                    triangle27_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    Exit Sub
                                End If

                            End If


                        End If


                    End If
                Next
            Next
        Next

        ' Second contact of attempt 1, run only after an anchor: a placed piece whose Left is
        ' exactly 30 more at the same Top. Only a piece lined up with the snapped coordinates can
        ' match.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g because the neighbour's g edge faces this
                                ' piece's d edge; the form therefore pairs this number with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_6.Left + 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                    ' couleur 1 or 4 accepts a g edge. On a refusal the snap is
                                    ' undone: the piece returns home and is enabled again so it
                                    ' can be dragged, even though trg1 is already 1 and no form
                                    ' follows.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = (chiffreg)

                                        ' The neighbour's number is kept in chiffre3g for line
                                        ' two. trd1 also decides later whether that line is filled
                                        ' or blanked with "/".
                                        trd1 = 1
                                    Else
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next
                Next
            Next
        End If

        ' Third contact of attempt 1: a placed piece whose Top is exactly 53 less at the same
        ' Left, i.e. directly above. Its b key needs couleur 3 or 4, and its number goes to
        ' chiffre4b for line three, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        chiffre4b = (chiffreb)

                                        trh1 = 1
                                    Else
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next

                Next
            Next
        End If

        ' The overlap check runs whether or not an anchor was found. If a placed even-suffixed
        ' piece has exactly this piece's Top and Left, the piece is re-enabled, sent home and the
        ' handler ends. Excluding triangle27_6's own name is essential, because after snapping
        ' this piece is itself disabled and even-suffixed and would always match. Because the
        ' check comes after the contact searches, a drop that passed them can still be refused
        ' here, before any form appears.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                                triangle27_6.Enabled = True
                                triangle27_6.Top = triangle27_1.Top
                                triangle27_6.Left = triangle27_1.Left
                                triangle27_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next

        Next

        ' The equation form is created only for an attempt-1 snap. It is shown before its labels
        ' are filled, so the values are written into an already visible window.
        If trg1 = 1 Then
            '2e triangle
            Dim f2e As New calculseul
            f2e.Show()
            ' Line one pairs the anchor's chiffre2d with this piece's chiffre1g (5). Operation 1
            ' keeps that order with "+". An operation value outside 1 to 4 leaves all three
            ' line-one labels unset.
            If operation = 1 Then
                f2e.chiffre1.Text = chiffre2d
                f2e.chiffre2.Text = chiffre1g
                f2e.signe1.Text = ("+")
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first. Example: chiffre2d 3 against
                    ' chiffre1g 5 fails 3 > 5, so chiffre1 gets 5 and chiffre2 gets 3, and the
                    ' line reads 5 - 3.
                    If chiffre2d > chiffre1g Then
                        f2e.chiffre1.Text = chiffre2d
                        f2e.chiffre2.Text = chiffre1g
                    Else
                        f2e.chiffre1.Text = chiffre1g
                        f2e.chiffre2.Text = chiffre2d
                    End If
                    f2e.signe1.Text = ("-")
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd lies in [0,1), so 2 * Rnd()
                        ' + 1 lies in [1,3), and Int turns it into 1 or 2, picking either operand
                        ' order for the product about half the time each.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f2e.chiffre1.Text = chiffre2d
                            f2e.chiffre2.Text = chiffre1g
                        Else
                            f2e.chiffre1.Text = chiffre1g
                            f2e.chiffre2.Text = chiffre2d
                        End If
                        f2e.signe1.Text = ("x")
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first ordering as subtraction. For
                            ' example, 14 and 7 give 14 : 7 whichever of the two values came from
                            ' the neighbour.
                            If chiffre2d > chiffre1g Then
                                f2e.chiffre1.Text = chiffre2d
                                f2e.chiffre2.Text = chiffre1g
                            Else
                                f2e.chiffre1.Text = chiffre1g
                                f2e.chiffre2.Text = chiffre2d
                            End If
                            f2e.signe1.Text = (":")
                        End If
                    End If
                End If
            End If
            ' Line two is filled only when the second contact exists. It pairs chiffre3g with
            ' chiffre1d (7) under the same rules as line one, with its own fresh random draw for
            ' multiplication.
            If trd1 = 1 Then
                If operation = 1 Then
                    f2e.chiffre3.Text = chiffre3g
                    f2e.chiffre4.Text = chiffre1d
                    f2e.signe2.Text = ("+")
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            f2e.chiffre3.Text = chiffre3g
                            f2e.chiffre4.Text = chiffre1d
                        Else
                            f2e.chiffre3.Text = chiffre1d
                            f2e.chiffre4.Text = chiffre3g
                        End If
                        f2e.signe2.Text = ("-")
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                f2e.chiffre3.Text = chiffre3g
                                f2e.chiffre4.Text = chiffre1d
                            Else
                                f2e.chiffre3.Text = chiffre1d
                                f2e.chiffre4.Text = chiffre3g
                            End If
                            f2e.signe2.Text = ("x")
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    f2e.chiffre3.Text = chiffre3g
                                    f2e.chiffre4.Text = chiffre1d
                                Else
                                    f2e.chiffre3.Text = chiffre1d
                                    f2e.chiffre4.Text = chiffre3g
                                End If
                                f2e.signe2.Text = (":")
                            End If
                        End If
                    End If
                End If
            End If

            ' Line three pairs the piece above, chiffre4b, with this piece's chiffre1h (4).
            If trh1 = 1 Then
                If operation = 1 Then
                    f2e.chiffre5.Text = chiffre4b
                    f2e.chiffre6.Text = chiffre1h
                    f2e.signe3.Text = ("+")
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            f2e.chiffre5.Text = chiffre4b
                            f2e.chiffre6.Text = chiffre1h
                        Else
                            f2e.chiffre5.Text = chiffre1h
                            f2e.chiffre6.Text = chiffre4b
                        End If
                        f2e.signe3.Text = ("-")
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                f2e.chiffre5.Text = chiffre4b
                                f2e.chiffre6.Text = chiffre1h
                            Else
                                f2e.chiffre5.Text = chiffre1h
                                f2e.chiffre6.Text = chiffre4b
                            End If
                            f2e.signe3.Text = ("x")
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    f2e.chiffre5.Text = chiffre4b
                                    f2e.chiffre6.Text = chiffre1h
                                Else
                                    f2e.chiffre5.Text = chiffre1h
                                    f2e.chiffre6.Text = chiffre4b
                                End If
                                f2e.signe3.Text = (":")
                            End If
                        End If
                    End If
                End If
            End If

            ' A missing contact blanks both operands and the result box of its line with "/" and
            ' disables that box, so an anchor alone leaves only line one to answer.
            If trd1 = 0 Then
                f2e.chiffre3.Text = ("/")
                f2e.chiffre4.Text = ("/")
                f2e.resultat2.Text = ("/")
                f2e.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f2e.chiffre5.Text = ("/")
                f2e.chiffre6.Text = ("/")
                f2e.resultat3.Text = ("/")
                f2e.resultat3.Enabled = False
            End If
            ' With neither extra contact there is only one line, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                f2e.total.Text = ("/")
                f2e.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x", but only
            ' for lines that were filled. m1 and m2 always get it here because line one exists
            ' whenever this form is built.
            If chiffremultiple = 1 Then
                f2e.m1.Text = nombrechiffre & " x"
                f2e.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f2e.m3.Text = nombrechiffre & " x"
                    f2e.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f2e.m5.Text = nombrechiffre & " x"
                    f2e.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Attempt 2 runs only if attempt 1 found no anchor. It mirrors attempt 1 with this piece
        ' 30 units left of the candidate, so the candidate's g edge is tested and its number is
        ' stored in chiffre2g, to be paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and a release at Left
                                ' 165, Top 108 give 165 - 170 = -5 and 8, both within 10, so the
                                ' piece snaps to Left 170, Top 100.
                                If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left - 30) <= 10 And triangle27_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = (chiffreg)
                                        triangle27_6.Top = ctrl.Top
                                        triangle27_6.Left = ctrl.Left - 30
                                        triangle27_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; attempts 1 and 3
                                        ' never assign it in this handler.
                                        gauche = 1

                                    Else
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Second contact of attempt 2: a placed piece exactly 30 units to the left at the same
            ' Top. Its d key needs couleur 2 or 4, and its number becomes chiffre3d, paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = (chiffred)
                                            trd2 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' Third contact of attempt 2 is the same piece-above test as in attempt 1, and it
            ' writes to the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = (chiffreb)
                                            trh2 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap refusal as after attempt 1, now evaluated at the attempt-2 position. It
            ' also runs when attempt 2 found nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                                    triangle27_6.Enabled = True
                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    triangle27_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' The attempt-2 form: line one is chiffre2g with chiffre1d (7), line two is chiffre3d
            ' with chiffre1g (5), and line three is chiffre4b with chiffre1h (4). Each line uses
            ' the same operation rules and its own random order for multiplication.
            If trg2 = 1 Then
                '2e triangle
                Dim f2e As New calculseul
                f2e.Show()
                If operation = 1 Then
                    f2e.chiffre1.Text = chiffre2g
                    f2e.chiffre2.Text = chiffre1d
                    f2e.signe1.Text = ("+")
                Else
                    If operation = 2 Then
                        ' Example for operation 2: chiffre2g 9 against chiffre1d 7 passes 9 > 7,
                        ' so the line reads 9 - 7.
                        If chiffre2g > chiffre1d Then
                            f2e.chiffre1.Text = chiffre2g
                            f2e.chiffre2.Text = chiffre1d
                        Else
                            f2e.chiffre1.Text = chiffre1d
                            f2e.chiffre2.Text = chiffre2g
                        End If
                        f2e.signe1.Text = ("-")
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                f2e.chiffre1.Text = chiffre2g
                                f2e.chiffre2.Text = chiffre1d
                            Else
                                f2e.chiffre1.Text = chiffre1d
                                f2e.chiffre2.Text = chiffre2g
                            End If
                            f2e.signe1.Text = ("x")
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    f2e.chiffre1.Text = chiffre2g
                                    f2e.chiffre2.Text = chiffre1d
                                Else
                                    f2e.chiffre1.Text = chiffre1d
                                    f2e.chiffre2.Text = chiffre2g
                                End If
                                f2e.signe1.Text = (":")
                            End If
                        End If
                    End If
                End If
                ' The second line's pairing is the reverse of attempt 1: the left neighbour's d
                ' number meets this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        f2e.chiffre3.Text = chiffre3d
                        f2e.chiffre4.Text = chiffre1g
                        f2e.signe2.Text = ("+")
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f2e.chiffre3.Text = chiffre3d
                                f2e.chiffre4.Text = chiffre1g
                            Else
                                f2e.chiffre3.Text = chiffre1g
                                f2e.chiffre4.Text = chiffre3d
                            End If
                            f2e.signe2.Text = ("-")
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    f2e.chiffre3.Text = chiffre3d
                                    f2e.chiffre4.Text = chiffre1g
                                Else
                                    f2e.chiffre3.Text = chiffre1g
                                    f2e.chiffre4.Text = chiffre3d
                                End If
                                f2e.signe2.Text = ("x")
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f2e.chiffre3.Text = chiffre3d
                                        f2e.chiffre4.Text = chiffre1g
                                    Else
                                        f2e.chiffre3.Text = chiffre1g
                                        f2e.chiffre4.Text = chiffre3d
                                    End If
                                    f2e.signe2.Text = (":")
                                End If
                            End If
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        f2e.chiffre5.Text = chiffre4b
                        f2e.chiffre6.Text = chiffre1h
                        f2e.signe3.Text = ("+")
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                f2e.chiffre5.Text = chiffre4b
                                f2e.chiffre6.Text = chiffre1h
                            Else
                                f2e.chiffre5.Text = chiffre1h
                                f2e.chiffre6.Text = chiffre4b
                            End If
                            f2e.signe3.Text = ("-")
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    f2e.chiffre5.Text = chiffre4b
                                    f2e.chiffre6.Text = chiffre1h
                                Else
                                    f2e.chiffre5.Text = chiffre1h
                                    f2e.chiffre6.Text = chiffre4b
                                End If
                                f2e.signe3.Text = ("x")
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        f2e.chiffre5.Text = chiffre4b
                                        f2e.chiffre6.Text = chiffre1h
                                    Else
                                        f2e.chiffre5.Text = chiffre1h
                                        f2e.chiffre6.Text = chiffre4b
                                    End If
                                    f2e.signe3.Text = (":")
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanking and the nombrechiffre labels follow trd2 and trh2 exactly as in the
                ' attempt-1 form.
                If trd2 = 0 Then
                    f2e.chiffre3.Text = ("/")
                    f2e.chiffre4.Text = ("/")
                    f2e.resultat2.Text = ("/")
                    f2e.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f2e.chiffre5.Text = ("/")
                    f2e.chiffre6.Text = ("/")
                    f2e.resultat3.Text = ("/")
                    f2e.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f2e.total.Text = ("/")
                    f2e.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    f2e.m1.Text = nombrechiffre & " x"
                    f2e.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f2e.m3.Text = nombrechiffre & " x"
                        f2e.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f2e.m5.Text = nombrechiffre & " x"
                        f2e.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Attempt 3 runs only when neither horizontal attempt found an anchor. It looks for a
        ' placed candidate directly above the release point.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot lies 53 below the candidate: this Top minus the
                                ' candidate's Top minus 53 must be between -10 and 10, and Left
                                ' must be within 10 of the candidate's Left. For a candidate at
                                ' Top 100, Left 200, a release Top of 143 to 163 qualifies; a
                                ' release at Top 158, Left 195 snaps to Top 153, Left 200.
                                If triangle27_6.Top - ctrl.Top - 53 <= 10 And triangle27_6.Top - ctrl.Top - 53 >= -10 And triangle27_6.Left - ctrl.Left <= 10 And triangle27_6.Left - ctrl.Left >= -10 Then
                                    ' couleur 3 or 4 accepts the candidate's b edge, which faces
                                    ' this piece's h edge, so chiffre2b is later paired with
                                    ' chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        chiffre2b = (chiffreb)
                                        triangle27_6.Top = ctrl.Top + 53
                                        triangle27_6.Left = ctrl.Left
                                        triangle27_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' After an attempt-3 snap the two side contacts are searched: a d key exactly 30 units
            ' left, giving chiffre3d, and a g key exactly 30 units right, giving chiffre4g. No
            ' piece-above search runs, because the anchor already sits on that side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = (chiffred)
                                            trd3 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' In this attempt trh3 marks the g contact on the right rather than a piece above, and
            ' line three is built from chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle27_6.Left + 30 = ctrl3.Left And triangle27_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre4g = (chiffreg)
                                            trh3 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap refusal as in the other attempts, evaluated at the attempt-3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                                    triangle27_6.Enabled = True
                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    triangle27_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' The attempt-3 form: line one is chiffre2b with chiffre1h (4), line two is chiffre3d
            ' with chiffre1g (5), and line three is chiffre4g with chiffre1d (7).
            If trg3 = 1 Then
                '3e triangle
                Dim f3e As New calculseul
                f3e.Show()
                If operation = 1 Then
                    f3e.chiffre1.Text = chiffre2b
                    f3e.chiffre2.Text = chiffre1h
                    f3e.signe1.Text = ("+")
                Else
                    If operation = 2 Then
                        ' Example for operation 2: chiffre2b 2 against chiffre1h 4 fails 2 > 4, so
                        ' the line reads 4 - 2.
                        If chiffre2b > chiffre1h Then
                            f3e.chiffre1.Text = chiffre2b
                            f3e.chiffre2.Text = chiffre1h
                        Else
                            f3e.chiffre1.Text = chiffre1h
                            f3e.chiffre2.Text = chiffre2b
                        End If
                        f3e.signe1.Text = ("-")
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                f3e.chiffre1.Text = chiffre2b
                                f3e.chiffre2.Text = chiffre1h
                            Else
                                f3e.chiffre1.Text = chiffre1h
                                f3e.chiffre2.Text = chiffre2b
                            End If
                            f3e.signe1.Text = ("x")
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    f3e.chiffre1.Text = chiffre2b
                                    f3e.chiffre2.Text = chiffre1h
                                Else
                                    f3e.chiffre1.Text = chiffre1h
                                    f3e.chiffre2.Text = chiffre2b
                                End If
                                f3e.signe1.Text = (":")
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        f3e.chiffre3.Text = chiffre3d
                        f3e.chiffre4.Text = chiffre1g
                        f3e.signe2.Text = ("+")
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f3e.chiffre3.Text = chiffre3d
                                f3e.chiffre4.Text = chiffre1g
                            Else
                                f3e.chiffre3.Text = chiffre1g
                                f3e.chiffre4.Text = chiffre3d
                            End If
                            f3e.signe2.Text = ("-")
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    f3e.chiffre3.Text = chiffre3d
                                    f3e.chiffre4.Text = chiffre1g
                                Else
                                    f3e.chiffre3.Text = chiffre1g
                                    f3e.chiffre4.Text = chiffre3d
                                End If
                                f3e.signe2.Text = ("x")
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f3e.chiffre3.Text = chiffre3d
                                        f3e.chiffre4.Text = chiffre1g
                                    Else
                                        f3e.chiffre3.Text = chiffre1g
                                        f3e.chiffre4.Text = chiffre3d
                                    End If
                                    f3e.signe2.Text = (":")
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third line's ordering rules match the other lines. For division, chiffre4g
                ' 21 against chiffre1d 7 gives 21 : 7.
                If trh3 = 1 Then
                    If operation = 1 Then
                        f3e.chiffre5.Text = chiffre4g
                        f3e.chiffre6.Text = chiffre1d
                        f3e.signe3.Text = ("+")
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                f3e.chiffre5.Text = chiffre4g
                                f3e.chiffre6.Text = chiffre1d
                            Else
                                f3e.chiffre5.Text = chiffre1d
                                f3e.chiffre6.Text = chiffre4g
                            End If
                            f3e.signe3.Text = ("-")
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    f3e.chiffre5.Text = chiffre4g
                                    f3e.chiffre6.Text = chiffre1d
                                Else
                                    f3e.chiffre5.Text = chiffre1d
                                    f3e.chiffre6.Text = chiffre4g
                                End If
                                f3e.signe3.Text = ("x")
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        f3e.chiffre5.Text = chiffre4g
                                        f3e.chiffre6.Text = chiffre1d
                                    Else
                                        f3e.chiffre5.Text = chiffre1d
                                        f3e.chiffre6.Text = chiffre4g
                                    End If
                                    f3e.signe3.Text = (":")
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanking follows trd3 and trh3 in the same way as the other two forms, with the
                ' total disabled only when both are 0.
                If trd3 = 0 Then
                    f3e.chiffre3.Text = ("/")
                    f3e.chiffre4.Text = ("/")
                    f3e.resultat2.Text = ("/")
                    f3e.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f3e.chiffre5.Text = ("/")
                    f3e.chiffre6.Text = ("/")
                    f3e.resultat3.Text = ("/")
                    f3e.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f3e.total.Text = ("/")
                    f3e.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f3e.m1.Text = nombrechiffre & " x"
                    f3e.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f3e.m3.Text = nombrechiffre & " x"
                        f3e.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f3e.m5.Text = nombrechiffre & " x"
                        f3e.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' With no anchor from any attempt, including every release below the socle guard, the
        ' piece goes back to triangle27_1's position. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_6.Top = triangle27_1.Top
            triangle27_6.Left = triangle27_1.Left
        End If

        ' The counter rises by one for each release that ended in a snap. Every Exit Sub above
        ' skips this step, so refused drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
