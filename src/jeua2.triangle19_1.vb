' Handles the release of the draggable piece triangle19_1 on Panel1. It tries to snap the piece
' beside or above a piece that is already placed and, when the piece fits, opens a calculseul form
' showing the arithmetic pairs it forms. Placed pieces are controls named triangleN_M with Enabled
' = False. The handler tries three anchor spots in turn (right of, left of, then above an
' even-suffixed piece) and takes the first one within a 10-pixel tolerance whose facing colour
' code, fetched through couleur_triangle, is allowed. After snapping it checks the other
' neighbours at exact offsets of 30 px sideways and 53 px vertically and collects their values
' through chiffrage; a colour mismatch or an overlap moves the piece back to triangle19_2's
' position. State is shared through form fields: couleur1/couleur and chiffre with
' chiffreg/chiffred/chiffreh are set before and read after each helper call, the tr* flags record
' which pairs matched, and compteurtriangle counts successful drops.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece; each rejection leaves through Exit Sub, so the
    ''' later stages run only while the earlier ones have not rejected the drop.
    ''' </summary>
    Private Sub triangle19_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_1.MouseUpEvent


        ' A right-button release swaps the visible control to triangle19_2 and brings it to the
        ' front. The placement checks below do not run afterwards.
        If e.button = 2 Then

            triangle19_1.Visible = False
            triangle19_2.Visible = True
            triangle19_2.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown; every release except a right-button
            ' one goes on to the placement logic below.
            _mouseDown = False
        End If


        ' These nine flags are fields, so they still hold the previous drop's result until cleared
        ' here, and every later branch tests them; for example, the left-side attempt runs only
        ' while trg1 is 0. Each group of three belongs to one anchor attempt: trg marks the anchor
        ' snap, trd a matched side neighbour and trh a matched vertical neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values of this piece, each paired with a neighbour's value in the form: chiffre1g
        ' with the piece 30 px to the left, chiffre1d with the piece 30 px to the right, and
        ' chiffre1b with the piece 53 px below.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 2


        ' First attempt: find a placed anchor whose right side this piece can sit against. Names
        ' are built as triangleA_B for A from 1 to 61 and B in 2, 4, 6, so only even-suffixed
        ' pieces can act as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Each of the 183 built names triggers a full pass over Panel1.Controls, and the
                ' name comparison inside acts as the lookup.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    ' Only disabled controls count as placed, and only those whose Top lies above
                    ' socle1.Top minus one triangle height; lower pieces are ignored as anchors,
                    ' while the neighbour scans further down have no such limit.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                        ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix and keeps
                        ' the rest, so "triangle12_4" gives "coul12_4d". couleur1 must be set
                        ' before couleur_triangle is called because the code reads the result from
                        ' couleur right after the call.
                        couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                        couleur_triangle()
                        ' Snap tolerance of 10 px each way around the spot 30 px right of the
                        ' anchor. Example: an anchor at Left 100, Top 200 and a release at Left
                        ' 138, Top 205 give 138 − 130 = 8 and 205 − 200 = 5, both in range, so the
                        ' piece snaps to Left 130, Top 200.
                        If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 _
                        And triangle19_1.Left - (ctrl.Left + 30) <= 10 And triangle19_1.Left - (ctrl.Left + 30) >= -10 Then
                            ' Colour code 4 is accepted by every side check in this handler;
                            ' otherwise a d side takes only 2, a g side only 3 and an h side only
                            ' 1.
                            If couleur = 2 Or couleur = 4 Then

                                ' chiffrage works from chiffre in the same way: after the call the
                                ' value is read from chiffred for a d name, chiffreg for a g name
                                ' and chiffreh for an h name.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snap exactly onto the anchor-relative position, because the
                                ' neighbour checks below use exact equality. Disabling marks the
                                ' piece as placed, which is why the overlap scans later exclude it
                                ' by name.
                                triangle19_1.Top = ctrl.Top
                                triangle19_1.Left = ctrl.Left + 30
                                triangle19_1.Enabled = False
                                trg1 = 1


                            Else
                                ' A colour mismatch at a spot within tolerance rejects the whole
                                ' drop: the piece returns to triangle19_2's position, and no form
                                ' or counter update happens.
                                triangle19_1.Top = triangle19_2.Top
                                triangle19_1.Left = triangle19_2.Left
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next
        Next
        ' Runs only after a successful anchor snap: look for a placed piece whose g side faces
        ' this piece from the right.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' Exact match with no tolerance: the piece already sits on its
                                ' snapped position, so a real neighbour is exactly 30 px further
                                ' right at the same Top.
                                If triangle19_1.Left + 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the form's second row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' A mismatch undoes the snap, including re-enabling the
                                        ' piece that was disabled when it snapped.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' Then look for a placed piece 53 px below at the same Left; its h side must be 1 or 4,
        ' and its value goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' 53 px is the vertical offset this handler uses between pieces
                                ' stacked one over the other, matched exactly as with the side
                                ' neighbour.
                                If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next

                Next
            Next


        End If

        ' Overlap check against placed pieces with odd suffixes 1, 3 and 5 at exactly the same
        ' position. The loop also builds "triangle19_1" itself, which is disabled after a snap,
        ' hence the name exclusion. It runs whether or not an anchor was found and before any form
        ' is created, so an overlapping drop opens nothing.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                triangle19_1.Enabled = True
                                triangle19_1.Top = triangle19_2.Top
                                triangle19_1.Left = triangle19_2.Left
                                triangle19_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        If trg1 = 1 Then

            ' Each successful drop creates a new calculseul instance. Show is non-modal, so the
            ' handler keeps running and fills the fields on the form already on screen.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' The first row pairs the anchor's d value with chiffre1g. operation selects the sign:
            ' 1 for addition, 2 for subtraction, 3 for multiplication, 4 for division; any other
            ' value leaves the row's fields untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value by the > comparison goes first, so the row reads a − b with a
                ' not less than b; on a tie the else branch puts chiffre1g first. Example:
                ' chiffre2d 4 and chiffre1g 9 show 9 − 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so Int(2 * Rnd() + 1) yields 1 or 2 and picks the
                ' factor order at random; Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour matched; it pairs that
            ' neighbour's g value with chiffre1d under the same operation rules.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"

                End If
            End If


            ' The third row comes from the neighbour below and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If


            End If


            ' A row without a matched neighbour gets "/" in every field, and its answer box is
            ' disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' With neither extra row present, the total box is disabled as well, leaving only the
            ' first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a prefix label of nombrechiffre
            ' followed by " x"; m3 to m6 are set only for rows that have a neighbour.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, reached only when no anchor was within tolerance on the first side,
        ' since a mismatch there already exited. It mirrors the first attempt with the sides
        ' swapped: the piece sits 30 px left of an anchor whose g side must be 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                            couleur_triangle()
                            ' Example: an anchor at Left 100, Top 200 and a release at Left 63,
                            ' Top 193 give 63 − 70 = −7 and 193 − 200 = −7, both in range, so the
                            ' piece snaps to Left 70, Top 200.
                            If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 _
                            And triangle19_1.Left - (ctrl.Left - 30) <= 10 And triangle19_1.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle19_1.Top = ctrl.Top
                                    triangle19_1.Left = ctrl.Left - 30
                                    triangle19_1.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only on this path.
                                    gauche = 1

                                Else
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next


            ' Neighbour exactly 30 px to the left whose d side must be 2 or 4; its value goes to
            ' chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next

                    Next
                Next


            End If

            ' Neighbour 53 px below, checked as in the first attempt and written to the same
            ' chiffre4h, with the flag trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next

                    Next
                Next


            End If

            ' Same overlap check as after the first attempt, again before any form is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next


            ' Rows for this attempt pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b, under the same operation rules as the first form.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If


                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If


                End If


                ' Placeholder handling for missing rows matches the first form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' Prefix labels as in the first form, again limited to rows that have a neighbour.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' Third attempt, only when neither side attempt snapped: the piece goes directly above an
        ' anchor, 53 px higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                            couleur_triangle()
                            ' Example: an anchor at Top 300, Left 100 and a release at Top 250,
                            ' Left 104 give 250 − 300 + 53 = 3 and 104 − 100 = 4, so the piece
                            ' snaps to Top 247, Left 100.
                            If triangle19_1.Top - ctrl.Top + 53 <= 10 And triangle19_1.Top - ctrl.Top + 53 >= -10 _
                            And triangle19_1.Left - ctrl.Left <= 10 And triangle19_1.Left - ctrl.Left >= -10 Then
                                ' The anchor's h side must be 1 or 4; its value becomes chiffre2h
                                ' for the first row, paired with chiffre1b.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    triangle19_1.Top = ctrl.Top - 53
                                    triangle19_1.Left = ctrl.Left
                                    triangle19_1.Enabled = False
                                    trg3 = 1

                                Else
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Left neighbour check as in the second attempt, setting chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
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

                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    ' Right neighbour check: the g side must be 3 or 4, otherwise
                                    ' the drop is undone; on a match it stores chiffre3g and sets
                                    ' trd3.
                                    If triangle19_1.Left + 30 = ctrl3.Left And triangle19_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next

                    Next
                Next


            End If

            ' Same overlap check as after the other attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Rows for this attempt pair chiffre2h with chiffre1b, and, when trd3 is set,
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If


                End If

                ' Placeholders for missing rows are filled as in the other forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' A snap in any of the three attempts counts as one placed piece; the running count is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor was within tolerance on any side, so the piece returns to triangle19_2's
        ' position. This line is reached only without an earlier Exit Sub, and the rejected drops
        ' before it had already moved the piece back.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle19_1.Top = triangle19_2.Top
            triangle19_1.Left = triangle19_2.Left

        End If

    End Sub

End Class
