' Decides, when a mouse button is released over the draggable piece triangle60_1, whether the
' piece can be fixed against triangles already placed in Panel1, and then opens a calculseul
' window holding the resulting exercises. Three placement attempts run in a fixed order: against a
' candidate to the piece's left, then to its right, then below it. Each later attempt runs only if
' the earlier ones found no anchor. Each attempt snaps the piece when it is within 10 pixels of
' the anchor, then looks for further neighbours at exact offsets of 30 px sideways or 53 px
' vertically. For every control it examines, it sets couleur1 and calls couleur_triangle before
' testing couleur, and for every neighbour it accepts, it sets chiffre and calls chiffrage before
' reading chiffred, chiffreg or chiffreh. A colour mismatch or an overlap sends the piece back to
' triangle60_2's coordinates and ends the handler. A successful placement increments
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler reads and writes many form-level fields (trg1 to trh3, the chiffre values,
    ''' couleur, operation, compteurtriangle). The order of the blocks below matters, because each
    ''' neighbour check depends on the flag and the snapped position that the block before it left
    ''' behind.
    ''' </summary>
    Private Sub triangle60_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_1.MouseUpEvent
        ' A right-button release hides triangle60_1 and brings triangle60_2 to the front. The
        ' placement checks below do not run for this same release.
        If (e.button = 2) Then
            triangle60_1.Visible = False
            triangle60_2.Visible = True
            triangle60_2.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears the drag flag. A release with any other button value
        ' except 2 still runs every placement check below and leaves _mouseDown as it was.
        If (e.button = 1) Then
            _mouseDown = False
        End If


        ' All nine flags are reset on every release so that a previous drop cannot leak into this
        ' one. trg1, trg2 and trg3 record which placement attempt found an anchor, and the trd and
        ' trh flags record whether the second-row and third-row neighbours were found for that
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed operands of triangle60_1 itself. The first attempt pairs chiffre1g with chiffre2d
        ' and chiffre1d with chiffre3g. The second attempt pairs chiffre1d with chiffre2g and
        ' chiffre1g with chiffre3d. The third attempt pairs chiffre1b with chiffre2h. Every third
        ' row pairs chiffre1b with chiffre4h.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 5

        ' First attempt: the piece is matched against candidates named triangleN_M, with N from 1
        ' to 61 and M taking only the even values 2, 4 and 6. For each of those 183 names the
        ' whole Panel1.Controls collection is walked to find the control with that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls()
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled, which is how placed
                        ' triangles are recognised throughout this handler. It must also have a
                        ' Top above socle1.Top minus one triangle1_1 height, so any control lying
                        ' within that height of socle1, or lower, is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_4 gives the key coul12_4d. The trailing
                            ' letter (d here, g or h elsewhere) selects a different key for the
                            ' same control.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test two lines below reads couleur immediately after this call,
                            ' so the decision relies on couleur_triangle having updated couleur
                            ' for the key just placed in couleur1.
                            Call couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the point 30 px right
                            ' of the candidate, at the candidate's height. Example: a candidate at
                            ' Top 100, Left 200 and a drop at Top 105, Left 232 give differences
                            ' of 5 and 2, both within range, so the piece snaps to Top 100, Left
                            ' 230.
                            If triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left + 30) <= 10 And triangle60_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour from 1 to 4 accepts this anchor. Any other value,
                                ' once the piece is inside the snap window, rejects the drop
                                ' outright rather than moving on to another candidate.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                    ' chiffrage takes its key from chiffre, and the value it
                                    ' leaves in chiffred is copied into chiffre2d. That copy
                                    ' becomes the operand shown beside chiffre1g on the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' The exact snap is required because the neighbour checks that
                                    ' follow compare positions with strict equality (Left + 30,
                                    ' Top + 53), not with the 10-pixel window.
                                    triangle60_1.Top = ctrl.Top
                                    triangle60_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Because triangle60_1
                                    ' then matches the overlap scan's own criteria, that scan has
                                    ' to exclude it by name.
                                    triangle60_1.Enabled = False
                                    ' The scan continues after a match, so a later candidate that
                                    ' is also within the window would move the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejected anchor: the piece jumps back to triangle60_2's
                                    ' coordinates and the handler ends. The neighbour checks, the
                                    ' calculseul window and the counter update are all skipped for
                                    ' this drop.
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Right-hand neighbour for the first attempt, checked only after a snap: a placed control
        ' exactly 30 px further right on the same Top. Example: anchor at Left 200 puts the piece
        ' at 230, so the neighbour must sit at Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls()
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read through its g key, and only colours 3 or 4
                                ' pass. That set is narrower than the 1 to 4 allowed on the
                                ' anchor's d key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle60_1.Left + 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds the second row of the window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the snap. The
                                        ' piece returns to triangle60_2's position and is enabled
                                        ' again, so the scans no longer treat it as placed.
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If


        ' Lower neighbour for the first attempt: a placed control 53 px lower at the same Left,
        ' read through its h key. Only colours 2 or 4 pass. Example: a piece snapped at Top 100,
        ' Left 230 looks for Top 153, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls()
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third row of the window, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap guard, run regardless of whether an anchor was found. It looks at odd-suffixed
        ' controls (1, 3, 5), the same family as triangle60_1. Any other placed one at exactly the
        ' same Top and Left sends the piece back and ends the handler, before any window opens or
        ' the counter moves.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls()
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is what stops the piece from colliding with itself,
                            ' since after a snap it is disabled and sits exactly at its own
                            ' coordinates.
                            If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                triangle60_1.Enabled = True
                                triangle60_1.Top = triangle60_2.Top
                                triangle60_1.Left = triangle60_2.Left
                                triangle60_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' An anchor was found, so a calculseul window is created and its first row is filled from
        ' chiffre2d and chiffre1g. operation chooses the sign: 1 gives +, 2 gives -, 3 gives x and
        ' 4 gives :. Any other value leaves row one's labels as the window created them.
        If trg1 = 1 Then
            Dim newform As New calculseul

            ' Show is modeless, so execution continues at once and fills the labels of the window
            ' that is already visible.
            newform.Show()
            If operation = 1 Then

                newform.chiffre1.Text = chiffre2d

                newform.chiffre2.Text = chiffre1g
                newform.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' For subtraction the larger value goes first. Example: chiffre2d 3 and chiffre1g
                ' 2 give 3 - 2, while chiffre2d 1 gives 2 - 1. On a tie the Else branch runs,
                ' which shows the same number twice.
                If chiffre2d > chiffre1g Then
                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else
                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = "-"


            ElseIf operation = 3 Then

                Randomize() ' initialisation du générateur de nombre aléatoires
                mul = Int((2 * Rnd()) + 1) ' renvoi un nombre entre 1 et 2 de façon aléatoire
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Example: Rnd 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                If mul = 1 Then


                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else

                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = "x"


            ElseIf operation = 4 Then


                ' Division also puts the larger value first. Example: chiffre2d 6 and chiffre1g 2
                ' give 6 : 2, and 2 with 6 gives 6 : 2 as well.
                If chiffre2d > chiffre1g Then
                    newform.chiffre1.Text = chiffre2d
                    newform.chiffre2.Text = chiffre1g
                Else
                    newform.chiffre1.Text = chiffre1g
                    newform.chiffre2.Text = chiffre2d
                End If
                newform.signe1.Text = ":"

            End If


            ' The second row is filled only if the right-hand neighbour was accepted. It pairs
            ' chiffre3g with chiffre1d and uses the same per-operation ordering as the first row.
            If trd1 = 1 Then
                If operation = 1 Then


                    newform.chiffre3.Text = chiffre3g

                    newform.chiffre4.Text = chiffre1d
                    newform.signe2.Text = "+"
                ElseIf operation = 2 Then


                    ' Same larger-first rule as row one. Example: chiffre3g 4 and chiffre1d 7 show
                    ' 7 - 4.
                    If chiffre3g > chiffre1d Then
                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d

                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = "-"


                ElseIf operation = 3 Then

                    Randomize() 'initialisation du générateur de nombre aléatoire
                    ' Each row draws its own mul, so the factor order of one row does not depend
                    ' on the order drawn for another.
                    mul = Int((2 * Rnd()) + 1)  'générationd'un nombre entre 1 et 2
                    If mul = 1 Then

                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d
                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        newform.chiffre3.Text = chiffre3g
                        newform.chiffre4.Text = chiffre1d
                    Else
                        newform.chiffre3.Text = chiffre1d
                        newform.chiffre4.Text = chiffre3g
                    End If
                    newform.signe2.Text = ":"
                End If
            End If

            ' The third row comes from the lower neighbour and pairs chiffre4h with chiffre1b,
            ' again ordered by operation.
            If trh1 = 1 Then
                If operation = 1 Then

                    newform.chiffre5.Text = chiffre4h

                    newform.chiffre6.Text = chiffre1b

                    newform.signe3.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre4h 9 and chiffre1b 5 show 9 - 5, while chiffre4h 3 shows 5 -
                    ' 3.
                    If chiffre4h > chiffre1b Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize() 'initialisation du générateur de nombre aléatoire
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then
                        newform.chiffre5.Text = chiffre4h
                        newform.chiffre6.Text = chiffre1b
                    Else
                        newform.chiffre5.Text = chiffre1b
                        newform.chiffre6.Text = chiffre4h
                    End If
                    newform.signe3.Text = ":"
                End If
            End If


            ' Rows without a neighbour show "/" in their operand labels and get a disabled result
            ' box, so only the exercises that exist can be answered.
            If trd1 = 0 Then
                newform.chiffre3.Text = "/"
                newform.chiffre4.Text = "/"
                newform.resultat2.Text = "/"
                newform.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                newform.chiffre5.Text = "/"
                newform.chiffre6.Text = "/"
                newform.resultat3.Text = "/"
                newform.resultat3.Enabled = False
            End If

            ' With neither extra row present, the total box is also set to "/" and disabled,
            ' leaving row one as the only input.
            If trd1 = 0 And trh1 = 0 Then
                newform.total.Text = "/"
                newform.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get the text nombrechiffre followed by "
            ' x". m3/m4 and m5/m6 get it only when their row was filled.
            If chiffremultiple = 1 Then
                newform.m1.Text = nombrechiffre & " x"
                newform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    newform.m3.Text = nombrechiffre & " x"
                    newform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    newform.m5.Text = nombrechiffre & " x"
                    newform.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, tried only when the first found no anchor. The piece is matched to the
        ' point 30 px left of a placed candidate, using the candidate's g key with colours 3 or 4.
        ' Example: a candidate at Top 100, Left 200 and a drop at Top 95, Left 165 give -5 and -5,
        ' so the piece snaps to Top 100, Left 170.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()
                                If triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left - 30) <= 10 And triangle60_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes row one's operand, paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle60_1.Top = ctrl.Top
                                        triangle60_1.Left = ctrl.Left - 30
                                        triangle60_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a wrong colour inside the snap
                                        ' window ends the handler with the piece back at
                                        ' triangle60_2's coordinates.
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' Left-hand neighbour for the second attempt: a placed control a further 30 px left on
            ' the same Top, read through its d key, where any colour from 1 to 4 passes. Example:
            ' anchor Left 200 puts the piece at 170, so the neighbour must be at Left 140.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d feeds row two, paired with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Lower neighbour for the second attempt: the same rule as in the first, 53 px lower
            ' at the same Left with h-key colours 2 or 4, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap guard as after the first attempt. It ends the handler before the second
            ' attempt's window opens if another placed odd-suffixed piece occupies exactly the
            ' same spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Window for the second attempt. Row one uses chiffre2g with chiffre1d, row two uses
            ' chiffre3d with chiffre1g, and row three uses chiffre4h with chiffre1b, each ordered
            ' by operation as in the first attempt.
            If trg2 = 1 Then
                Dim newform As New calculseul

                newform.Show()
                If operation = 1 Then

                    newform.chiffre1.Text = chiffre2g

                    newform.chiffre2.Text = chiffre1d
                    newform.signe1.Text = "+"
                ElseIf operation = 2 Then


                    ' Example: chiffre2g 8 and chiffre1d 7 show 8 - 7, while chiffre2g 5 shows 7 -
                    ' 5.
                    If chiffre2g > chiffre1d Then
                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d

                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize() 'initialisation du générateur de nombre aléatoire
                    mul = Int((2 * Rnd()) + 1)  'générationd'un nombre entre 1 et 2
                    ' mul 1 keeps the neighbour's value first. mul 2 puts chiffre1d first.
                    If mul = 1 Then

                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d
                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        newform.chiffre1.Text = chiffre2g
                        newform.chiffre2.Text = chiffre1d
                    Else
                        newform.chiffre1.Text = chiffre1d
                        newform.chiffre2.Text = chiffre2g
                    End If
                    newform.signe1.Text = ":"

                End If


                If trd2 = 1 Then
                    If operation = 1 Then

                        newform.chiffre3.Text = chiffre3d

                        newform.chiffre4.Text = chiffre1g
                        newform.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        ' Row two keeps the larger-first rule. Example: chiffre3d 1 and chiffre1g
                        ' 2 show 2 - 1.
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g

                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize() 'initialisation du générateur de nombre aléatoire
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g

                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = ":"
                    End If
                End If

                ' Row three of the second attempt depends on trh2 and reuses chiffre4h exactly as
                ' the first attempt does.
                If trh2 = 1 Then
                    If operation = 1 Then


                        newform.chiffre5.Text = chiffre4h

                        newform.chiffre6.Text = chiffre1b

                        newform.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b

                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize() 'initialisation du générateur de nombre aléatoire
                        mul = Int((2 * Rnd()) + 1)  'générationd'un nombre entre 1 et 2
                        If mul = 1 Then

                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b

                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = ":"
                    End If
                End If

                ' Missing rows of the second attempt are filled with "/" and their result boxes
                ' disabled, following the same rules as the first attempt's window.
                If trd2 = 0 Then
                    newform.chiffre3.Text = "/"
                    newform.chiffre4.Text = "/"
                    newform.resultat2.Text = "/"
                    newform.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    newform.chiffre5.Text = "/"
                    newform.chiffre6.Text = "/"
                    newform.resultat3.Text = "/"
                    newform.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    newform.total.Text = "/"
                    newform.total.Enabled = False
                End If

                ' The m labels for the second attempt's rows are filled exactly as in the first
                ' attempt's window, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    newform.m1.Text = nombrechiffre & " x"
                    newform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        newform.m3.Text = nombrechiffre & " x"
                        newform.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        newform.m5.Text = nombrechiffre & " x"
                        newform.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, only when both side attempts failed. The piece is matched 53 px above a
        ' placed candidate at the same Left, using the candidate's h key with colours 2 or 4.
        ' Example: a candidate at Top 200, Left 100 and a drop at Top 150, Left 104 give 3 and 4,
        ' so the piece snaps to Top 147, Left 100.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle60_1.Top - ctrl.Top + 53 <= 10 And triangle60_1.Top - ctrl.Top + 53 >= -10 And triangle60_1.Left - ctrl.Left <= 10 And triangle60_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h becomes row one's operand, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle60_1.Top = ctrl.Top - 53
                                        triangle60_1.Left = ctrl.Left
                                        triangle60_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Left-hand neighbour for the third attempt: a placed control 30 px left of the
            ' snapped piece on the same Top, read through its d key with any colour from 1 to 4.
            ' It fills chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right-hand neighbour for the third attempt: a placed control 30 px right on the same
            ' Top, tested through its g key. Only colours 3 or 4 pass, and a failure undoes the
            ' snap.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle60_1.Left + 30 = ctrl3.Left And triangle60_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap guard, placed before the third attempt's window is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Window for the third attempt. Row one uses chiffre2h with chiffre1b, and row two
            ' uses chiffre3d with chiffre1g when trd3 is set. Row three depends on trh3.
            If trg3 = 1 Then
                Dim newform As New calculseul

                newform.Show()
                If operation = 1 Then

                    newform.chiffre1.Text = chiffre2h
                    newform.chiffre2.Text = chiffre1b
                    newform.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre2h 6 and chiffre1b 5 show 6 - 5, while chiffre2h 2 shows 5 -
                    ' 2.
                    If chiffre2h > chiffre1b Then
                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b

                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize() 'initialisation du générateur de nombre aléatoire
                    mul = Int((2 * Rnd()) + 1) 'générationd'un nombre entre 1 et 2
                    If mul = 1 Then

                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b
                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        newform.chiffre1.Text = chiffre2h
                        newform.chiffre2.Text = chiffre1b

                    Else
                        newform.chiffre1.Text = chiffre1b
                        newform.chiffre2.Text = chiffre2h
                    End If
                    newform.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then


                        newform.chiffre3.Text = chiffre3d

                        newform.chiffre4.Text = chiffre1g
                        newform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row two uses chiffre3d even though the right-hand check also sets trd3.
                        ' Whichever neighbour set the flag, this row shows the value last stored
                        ' in chiffre3d.
                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g

                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize() 'initialisation du générateur de nombre aléatoire
                        mul = Int((2 * Rnd()) + 1) 'générationd'un nombre entre 1 et 2
                        If mul = 1 Then


                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g
                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            newform.chiffre3.Text = chiffre3d
                            newform.chiffre4.Text = chiffre1g

                        Else
                            newform.chiffre3.Text = chiffre1g
                            newform.chiffre4.Text = chiffre3d
                        End If
                        newform.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then


                        newform.chiffre5.Text = chiffre4h

                        newform.chiffre6.Text = chiffre1b

                        newform.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b

                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize() 'initialisation du générateur de nombre aléatoire
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b
                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            newform.chiffre5.Text = chiffre4h
                            newform.chiffre6.Text = chiffre1b

                        Else
                            newform.chiffre5.Text = chiffre1b
                            newform.chiffre6.Text = chiffre4h
                        End If
                        newform.signe3.Text = ":"
                    End If
                End If

                ' Rows of the third attempt without a neighbour get "/" and disabled result boxes,
                ' as in the other two windows.
                If trd3 = 0 Then
                    newform.chiffre3.Text = "/"
                    newform.chiffre4.Text = "/"
                    newform.resultat2.Text = "/"
                    newform.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    newform.chiffre5.Text = "/"
                    newform.chiffre6.Text = "/"
                    newform.resultat3.Text = "/"
                    newform.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    newform.total.Text = "/"
                    newform.total.Enabled = False
                End If

                ' The m labels are filled only for rows flagged by trd3 and trh3, besides m1 and
                ' m2.
                If chiffremultiple = 1 Then
                    newform.m1.Text = nombrechiffre & " x"
                    newform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        newform.m3.Text = nombrechiffre & " x"
                        newform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        newform.m5.Text = nombrechiffre & " x"
                        newform.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The placement counter rises by one per release that reaches this point with an anchor
        ' found. Drops ended by a colour mismatch or the overlap guard exit earlier and are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt found an anchor, the piece returns to triangle60_2's coordinates. Its
        ' Enabled state is not changed here, since only a successful snap sets it to False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_1.Top = triangle60_2.Top
            triangle60_1.Left = triangle60_2.Left
        End If

    End Sub

End Class
