' Handles the release of one draggable piece on Panel1: when it lands within ten pixels of a
' docking spot beside or above a disabled piece, it snaps there and the pieces it would touch are
' checked. Each candidate is found by building a name such as triangle12_4 and scanning
' Panel1.Controls for it. The code fills couleur1 before every call to couleur_triangle and then
' tests couleur. It fills chiffre before every chiffrage call and then reads chiffreg, chiffred or
' chiffreh. Accepted values pass through form-level fields into a calculseul window, and
' compteurtriangle counts each successful placement.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle50_3. After a left release it tries to dock the
    ''' piece against a settled piece in three ways, in order: to its right, to its left, then above
    ''' it. A later way is tried only if the earlier ones found nothing. On success it opens a
    ''' calculation window and adds one to the counter. Otherwise the piece goes back to where
    ''' triangle50_2 sits.
    ''' </summary>
    Private Sub triangle50_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_3.MouseUpEvent
        ' A right click shows triangle50_4 in place of this piece. The handler leaves here, so the
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle50_3.Visible = False
            triangle50_4.Visible = True
            triangle50_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any button other than 1 or 2 does
        ' not exit, so it still runs the placement checks below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These nine flags are fields rather than locals, so they are cleared on every release;
        ' without this, a docking found on an earlier drop would carry into this one. The trg
        ' flags record which of the three docking ways snapped, the trd flags a side neighbour and
        ' the trh flags a piece below, and the blocks further down branch on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this piece's three sides and are the second operand of every
        ' row in the calculation window. chiffre1g is paired with a piece on the left, chiffre1d
        ' with a piece on the right and chiffre1b with a piece below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 6

        ' First way: look for an anchor among the even-suffixed names triangle1_2 to triangle61_6,
        ' 183 names in all. The loop does not stop at a match, so once the piece has snapped,
        ' later names are tested against its new position.
        For a = 1 To 61
            For b = 2 To 6 Step 2


                triangle = "triangle" & a & "_" & b
                ' Each name costs a full pass over Panel1's controls. A name with no control
                ' simply matches nothing.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, the same state this handler gives
                        ' triangle50_3 when it snaps. Its Top must also be below socle1.Top minus
                        ' triangle1_1.Height: with socle1.Top 500 and a height of 50, only anchors
                        ' with Top under 450 count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The trailing letter selects which
                            ' side's key is passed to couleur_triangle, and the same key is
                            ' rebuilt into chiffre below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The docking spot is 30 pixels to the right of the anchor at the same
                            ' Top, with 10 pixels of slack on each axis. An anchor at Left 100,
                            ' Top 200 accepts a drop with Left 120 to 140 and Top 190 to 210.
                            If Me.triangle50_3.Top - ctrl.Top <= 10 And Me.triangle50_3.Top - ctrl.Top >= -10 And Me.triangle50_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle50_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 1 and 4 are accepted for an anchor on the
                                ' left. Any other code sends the piece to triangle50_2's position
                                ' and leaves the handler at once, so no other way is tried, no
                                ' window opens and the counter is not touched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's value for the first row of the
                                    ' window before chiffrage is called again for the neighbours.
                                    chiffre2d = chiffred

                                    ' Snapping sets exact coordinates, and the neighbour and
                                    ' overlap checks below rely on that because they compare with
                                    ' = and no slack. Disabling the piece puts it in the same
                                    ' state the searches in this handler look for in an anchor.
                                    Me.triangle50_3.Top = ctrl.Top
                                    Me.triangle50_3.Left = ctrl.Left + 30
                                    Me.triangle50_3.Enabled = False
                                    trg1 = 1
                                Else
                                    Me.triangle50_3.Top = triangle50_2.Top
                                    Me.triangle50_3.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl
            Next b
        Next a


        ' Right-hand neighbour, searched only after a snap: a disabled even-suffixed piece exactly
        ' 30 pixels to the right at the same Top. Unlike the anchor search, no height limit
        ' against socle1 applies.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If Me.triangle50_3.Left + 30 = ctrl2.Left And Me.triangle50_3.Top = ctrl2.Top Then

                                    ' Any code from 1 to 4 passes for a right-hand neighbour.
                                    ' Otherwise the piece goes back by triangle50_2 and is
                                    ' re-enabled, which undoes the Enabled = False from the snap,
                                    ' and the handler stops before any window or count.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value feeds the second row, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        Me.triangle50_3.Top = triangle50_2.Top
                                        Me.triangle50_3.Left = triangle50_2.Left
                                        Me.triangle50_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If



        ' Piece below: a disabled even-suffixed piece whose Top is exactly 53 greater at the same
        ' Left. A piece snapped at Top 200, Left 130 looks for one at Top 253, Left 130. Only
        ' codes 3 and 4 pass, and any other code undoes the whole drop.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If Me.triangle50_3.Top + 53 = ctrl3.Top And Me.triangle50_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' This value feeds the third row, paired with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        Me.triangle50_3.Top = triangle50_2.Top
                                        Me.triangle50_3.Left = triangle50_2.Left
                                        Me.triangle50_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' Overlap check over the odd-suffixed names, which the searches above never visit. It runs
        ' whether or not a snap happened, so a drop that lands exactly on a disabled odd piece is
        ' rejected here, before the left and above ways are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle50_3 is itself one of the odd names and is disabled once
                            ' snapped, so without the name test it would always match its own
                            ' position.
                            If Me.triangle50_3.Top = ctrl4.Top And Me.triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then

                                Me.triangle50_3.Enabled = True
                                Me.triangle50_3.Top = triangle50_2.Top
                                Me.triangle50_3.Left = triangle50_2.Left
                                Me.triangle50_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        ' The window is built only after every check has passed, so an early exit above never
        ' leaves a half-filled window open.
        If trg1 = 1 Then


            ''gestion du calcul total
            Dim resultat As New calculseul
            ' The form is shown first and then filled. Row one is chiffre1, signe1 and chiffre2
            ' for the anchor, row two is chiffre3, signe2 and chiffre4 for a side neighbour, and
            ' row three is chiffre5, signe3 and chiffre6 for the piece below.
            resultat.Show()
            ' operation selects the sign for every row. A value outside 1 to 4 writes neither
            ' operand nor sign for that row.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d

                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Subtraction puts the greater of the two values first, so 3 and 5 show as 5 - 3.
                ' A tie takes the Else branch and puts chiffre1g first, which gives the same row.
                If chiffre2d > chiffre1g Then

                    resultat.chiffre1.Text = chiffre2d

                    resultat.chiffre2.Text = chiffre1g
                Else

                    resultat.chiffre1.Text = chiffre1g

                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() * 2 + 1 lies in [1, 3), so Int
                ' gives 1 or 2 with about equal chance and the order of the two factors is a coin
                ' toss.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then

                    resultat.chiffre1.Text = chiffre2d

                    resultat.chiffre2.Text = chiffre1g
                Else

                    resultat.chiffre1.Text = chiffre1g

                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same greater-first order as subtraction, so 2 and 6 show as 6
                ' : 2.
                If chiffre2d > chiffre1g Then

                    resultat.chiffre1.Text = chiffre2d

                    resultat.chiffre2.Text = chiffre1g
                Else

                    resultat.chiffre1.Text = chiffre1g

                    resultat.chiffre2.Text = chiffre2d
                End If

                resultat.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was accepted. It pairs
            ' chiffre3g with chiffre1d and orders the operands per operation, as in the first row.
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
                    ' Each row draws its own toss, so the rows of one window may come out in
                    ' different orders.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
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

            ' The third row is filled only when a piece below was accepted, pairing chiffre4h with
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
                    mul = Int(Rnd() * 2 + 1)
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

            ' A row with no partner is marked "/" and its result box is disabled.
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
            ' The total is shut only when both optional rows are missing. A piece with a
            ' right-hand neighbour but nothing below keeps total enabled while row three shows
            ' "/".
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets labels built from nombrechiffre, for
            ' example 3 gives "3 x". The m labels of rows marked "/" are not written here.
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


        ' Second way, tried only when the first did not snap: the anchor lies to the right and the
        ' piece snaps 30 pixels to its left. An anchor at Left 100, Top 200 accepts Left 60 to 80
        ' and Top 190 to 210, and the piece becomes Left 70.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                ' Here the anchor's key ends in g and codes 1 to 4 pass, the same
                                ' rule as for the right-hand neighbour in the first way.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If Me.triangle50_3.Top - ctrl.Top <= 10 And Me.triangle50_3.Top - ctrl.Top >= -10 And Me.triangle50_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle50_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle50_3.Top = ctrl.Top
                                        Me.triangle50_3.Left = ctrl.Left - 30
                                        Me.triangle50_3.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this way was used. This handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        Me.triangle50_3.Top = triangle50_2.Top
                                        Me.triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl

                Next b
            Next a


            ' Left-hand neighbour: a piece exactly 30 pixels further left at the same Top. Its key
            ' ends in d, only codes 1 and 4 pass, and its value is kept as chiffre3d for the
            ' second row.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle50_3.Left - 30 = ctrl2.Left And Me.triangle50_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle50_3.Top = triangle50_2.Top
                                            Me.triangle50_3.Left = triangle50_2.Left
                                            Me.triangle50_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' Piece below, tested exactly as in the first way and written to the same chiffre4h
            ' field.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If Me.triangle50_3.Top + 53 = ctrl3.Top And Me.triangle50_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle50_3.Top = triangle50_2.Top
                                            Me.triangle50_3.Left = triangle50_2.Left
                                            Me.triangle50_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' The overlap check is repeated because the earlier one saw only the drop position,
            ' not the spot this way may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If Me.triangle50_3.Top = ctrl4.Top And Me.triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then

                                    Me.triangle50_3.Enabled = True
                                    Me.triangle50_3.Top = triangle50_2.Top
                                    Me.triangle50_3.Left = triangle50_2.Left
                                    Me.triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' In the second way's window, the anchor's chiffre2g is paired with chiffre1d, the
            ' left neighbour's chiffre3d with chiffre1g and the lower piece's chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then


                ''gestion du calcul total
                Dim resultat As New calculseul
                ' Each way builds its own calculseul instance. Since at most one way can snap, a
                ' release opens at most one window.
                resultat.Show()
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2g

                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Same greater-first ordering as the first way, with a tie putting chiffre1d
                    ' first.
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
                    mul = Int(Rnd() * 2 + 1)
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
                        mul = Int(Rnd() * 2 + 1)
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' The "/" markings here follow trd2 and trh2. On this path trd1 and trh1 are still
                ' 0, because the first way's neighbour searches run only after it snaps.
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


        ' Third way, tried only when neither side docking snapped: the piece goes 53 pixels above
        ' the anchor at the same Left. The test asks that the drop Top lie within 10 of ctrl.Top -
        ' 53, so an anchor at Top 300, Left 100 accepts Top 237 to 257 and Left 90 to 110 and
        ' snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                ' The anchor's key ends in h and only codes 3 and 4 pass, the same
                                ' rule used for a piece below in the other ways.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If Me.triangle50_3.Top - ctrl.Top + 53 <= 10 And Me.triangle50_3.Top - ctrl.Top + 53 >= -10 And Me.triangle50_3.Left - ctrl.Left <= 10 And Me.triangle50_3.Left - ctrl.Left >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        Me.triangle50_3.Top = ctrl.Top - 53
                                        Me.triangle50_3.Left = ctrl.Left
                                        Me.triangle50_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle50_3.Top = triangle50_2.Top
                                        Me.triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' Both side neighbours are searched, left first and then right, and either one sets
            ' trd3. The left test stores chiffre3d and the right test stores chiffre3g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle50_3.Left - 30 = ctrl2.Left And Me.triangle50_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            Me.triangle50_3.Top = triangle50_2.Top
                                            Me.triangle50_3.Left = triangle50_2.Left
                                            Me.triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand test uses a g key and accepts codes 1 to 4,
                                    ' as in the first way.
                                    If Me.triangle50_3.Left + 30 = ctrl3.Left And Me.triangle50_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle50_3.Top = triangle50_2.Top
                                            Me.triangle50_3.Left = triangle50_2.Left
                                            Me.triangle50_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Last overlap check, made at the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If Me.triangle50_3.Top = ctrl4.Top And Me.triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then

                                    Me.triangle50_3.Enabled = True
                                    Me.triangle50_3.Top = triangle50_2.Top
                                    Me.triangle50_3.Left = triangle50_2.Left
                                    Me.triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' In the third way's window, the anchor's chiffre2h is paired with chiffre1b in row
            ' one. When trd3 is 1, chiffre3d is paired with chiffre1g in row two.
            If trg3 = 1 Then
                ''gestion du calcul total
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
                    mul = Int(Rnd() * 2 + 1)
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' Row three reads trh3 and the chiffre4h field and follows the same per-operation
                ' ordering as the other rows.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' The "/" marking and disabled boxes follow trd3 and trh3, as in the other ways.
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
                ' Multiplier labels follow the same row rules, with row two keyed on trd3 and row
                ' three on trh3.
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
        ' Each later way runs only while the earlier flags are 0, so at most one trg flag is 1. A
        ' successful release therefore adds exactly one to compteurtriangle and shows the new
        ' count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no way snapped, the piece goes back to triangle50_2's position. Drops rejected by a
        ' colour or overlap test have already left through Exit Sub, so they reach neither this
        ' step nor the counter.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle50_3.Top = triangle50_2.Top
            Me.triangle50_3.Left = triangle50_2.Left
        End If
    End Sub

End Class
