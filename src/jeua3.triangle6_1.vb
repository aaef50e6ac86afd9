' Snaps the triangle6_1 control onto already placed controls in Panel1 when a mouse button is
' released, then opens a calculseul form filled with number pairs and operator signs. The handler
' tries three placements in a fixed order: to the right of a placed control, then to its left,
' then above it. Each later attempt runs only if no earlier one snapped. Every attempt checks
' colour codes through couleur_triangle and reads edge numbers through chiffrage; both work
' through shared fields (couleur1 and couleur, chiffre and chiffred/chiffreg/chiffreh) that are
' set just before each call. A colour mismatch or an overlap sends triangle6_1 back to
' triangle6_2's position and ends the handler, while a successful snap disables triangle6_1, fills
' the form and increments compteurtriangle.
Partial Public Class jeua3
    Inherits Form


    ''' <summary>
    ''' Runs on every button release over triangle6_1. The result depends entirely on triangle6_1's
    ''' Top and Left at that moment and on which controls in Panel1 are disabled.
    ''' </summary>
    Private Sub triangle6_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_1.MouseUpEvent
        ' Button 2 swaps which of the two controls is shown. The snap checks below do not run after
        ' a right release.
        If e.button = 2 Then
            triangle6_1.Visible = False
            triangle6_2.Visible = True
            ' BringToFront raises triangle6_2 to the top of its container's z-order, so no
            ' overlapping control hides it after the swap.
            triangle6_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any button other than 1 or 2 leaves
        ' _mouseDown set but still runs every snap check below.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags record, for each placement mode (1: right of a control, 2: left of it,
        ' 3: above it), whether the main snap (trg), the side neighbour (trd) and the lower
        ' neighbour (trh) matched. They must start at 0 because each later mode and the final
        ' counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These fixed numbers are triangle6_1's side of each pairing in the form. chiffre1g is
        ' paired with the d value of a control on its left, chiffre1d with the g value of a
        ' control on its right, and chiffre1b with the h value of a control below it.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 5

        ' Mode 1 scan. The numbers 1 to 61 combined with suffixes 2, 4 and 6 give 183 candidate
        ' names, and each name is looked up by a full pass over Panel1.Controls. Only
        ' even-suffixed names are candidates to snap to.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The & operator turns the loop numbers into text, so a = 6 and b = 2 give
                ' "triangle6_2".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is the same state this handler gives
                        ' triangle6_1 once it snaps. Its Top must also be strictly less than
                        ' socle1.Top minus triangle1_1.Height. The neighbour scans further down do
                        ' not apply this socle test.
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 is longer than any suffix here, so the whole suffix is
                            ' kept: "triangle12_4" gives couleur1 = "coul12_4d". couleur_triangle
                            ' is called after couleur1 is set, and couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The window is ±10 pixels around the spot 30 pixels right of ctrl on
                            ' the same Top. With ctrl at Left 200 and Top 100 the spot is (230,
                            ' 100). A release at Left 237, Top 94 passes (differences 7 and -6); a
                            ' release at Left 241 fails (difference 11).
                            If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And _
                                 triangle6_1.Left - (ctrl.Left + 30) <= 10 And triangle6_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 accept on this side. Any other code rejects
                                ' the drop at once, and the handler ends before any form or
                                ' counter update. The loops do not stop after a match, so a later
                                ' candidate within 10 pixels of the snapped spot is also tested.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is driven by the name in chiffre. The value it
                                    ' leaves in chiffred is kept as chiffre2d, which is paired
                                    ' with chiffre1g in the form's first row.
                                    chiffre2d = chiffred

                                    ' The snap writes exact coordinates because the neighbour and
                                    ' overlap scans below compare with = rather than with a
                                    ' tolerance. Disabling triangle6_1 marks it as placed for the
                                    ' overlap scan.
                                    triangle6_1.Top = ctrl.Top
                                    triangle6_1.Left = ctrl.Left + 30
                                    triangle6_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected snap triangle6_1 jumps to triangle6_2's
                                    ' position. Enabled is left alone because nothing has disabled
                                    ' triangle6_1 yet on this path.
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-neighbour check, run only after a mode 1 snap. An even-suffixed disabled control
        ' exactly 30 pixels to the right on the same Top must show colour 3 or 4 on its g side. A
        ' match sets trd1 and chiffre3g; a mismatch undoes the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact equality is enough here because triangle6_1 was just moved
                                ' to exact coordinates. For example, with triangle6_1 at Left 230
                                ' the neighbour must be at Left 260.
                                If triangle6_1.Left + 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        ' Re-enabling is needed because the snap above disabled
                                        ' triangle6_1; otherwise it would stay in the placed state
                                        ' after being sent back.
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Lower-neighbour check. An even-suffixed disabled control at the same Left and exactly 53
        ' pixels lower must show colour 1 or 4 on its h side, which gives chiffre4h and sets trh1.
        ' This check runs even when the right-neighbour check found nothing.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With triangle6_1 at Top 100, only a control at Top 153
                                ' qualifies.
                                If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against odd-suffixed names (1, 3, 5). A disabled one at exactly the same
        ' Top and Left means the spot is taken, so the drop is undone. triangle6_1 has suffix 1
        ' and is disabled after a snap, so the name test keeps it from matching itself. When
        ' nothing snapped, triangle6_1 is still enabled and is skipped anyway.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_1" Then
                                triangle6_1.Enabled = True
                                triangle6_1.Top = triangle6_2.Top
                                triangle6_1.Left = triangle6_2.Left
                                triangle6_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' A new calculseul form is built on each successful mode 1 snap. Row 1 pairs chiffre2d
        ' with chiffre1g, row 2 covers the right neighbour and row 3 the lower neighbour.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            ' Show is non-modal, so the handler keeps running and fills the labels of the form
            ' that is already visible.
            calcul.Show()

            ' operation chooses the sign. 1 adds in a fixed order. 2 and 4 put the larger number
            ' first, so 3 and 8 under operation 2 show "8 - 3". 3 multiplies in a random order.
            ' Any other value leaves row 1's numbers and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 with equal odds; that choice decides which factor comes first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                ' Division also puts the larger value first: 2 and 8 show "8 : 2".
                calcul.signe1.Text = ":"
            End If

            ' Row 2 follows the same operation rules, pairing chiffre3g from the right neighbour
            ' with chiffre1d. It is filled only if trd1 matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4h from the lower neighbour with chiffre1b under the same rules,
            ' and only if trh1 matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both number labels and in its result
            ' field. The result field is also disabled, so the user cannot type into it.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total is disabled only when both extra rows are empty, which leaves just row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels. Row 1 always qualifies; rows 2 and 3 qualify only when their neighbour
            ' matched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 found no snap. Here triangle6_1 may sit 30 pixels left
        ' of a placed even-suffixed control, within ±10 pixels. The control's g colour must be 3
        ' or 4, and its value chiffre2g is paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' With ctrl at Left 200 and Top 100 the spot is (170, 100). A
                                ' release at Left 165, Top 108 passes (differences -5 and 8) and
                                ' snaps to (170, 100).
                                If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And _
                                     triangle6_1.Left - (ctrl.Left - 30) <= 10 And triangle6_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle6_1.Top = ctrl.Top
                                        triangle6_1.Left = ctrl.Left - 30
                                        triangle6_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap, and nothing
                                        ' in this handler resets it to another value.
                                        gauche = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        ' This reject happens before any snap, so Enabled is still
                                        ' True and is not touched.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour check for mode 2. A disabled control exactly 30 pixels further left
            ' on the same Top must show d colour 2 or 4. Its value, chiffre3d, goes into row 2
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            ' The snap disabled triangle6_1, so it is re-enabled
                                            ' before being sent back.
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Lower-neighbour check, the same as in mode 1, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap rejection as in mode 1, now applied to the left-side position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Fills a fresh calculseul form with the same operation rules as mode 1, but row 1
            ' pairs chiffre2g with chiffre1d and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and disabled exactly as in mode 1, using the mode 2
                ' flags.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as mode 1, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If

        ' Mode 3 is tried only when neither side snap happened. Here triangle6_1 may sit 53 pixels
        ' above a placed even-suffixed control at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The first test shifts by 53 so the target is ctrl.Top - 53. With
                                ' ctrl.Top 300, a release at Top 240 gives 240 - 300 + 53 = -7,
                                ' which passes and snaps triangle6_1 to Top 247.
                                If triangle6_1.Top - ctrl.Top + 53 <= 10 And triangle6_1.Top - ctrl.Top + 53 >= -10 And _
                                     triangle6_1.Left - ctrl.Left <= 10 And triangle6_1.Left - ctrl.Left >= -10 Then
                                    ' The control's h colour must be 1 or 4. Its value, chiffre2h,
                                    ' is paired with chiffre1b in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle6_1.Top = ctrl.Top - 53
                                        triangle6_1.Left = ctrl.Left
                                        triangle6_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' As in the other modes, a reject before the snap leaves
                                        ' Enabled unchanged.
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours in mode 3. This scan looks 30 pixels to the left for d colour 2 or
            ' 4, which gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This scan looks 30 pixels to the right for g colour 3 or 4, which gives chiffre3g
            ' and also sets trd3. A mismatch on either side undoes the snap even if the other side
            ' matched.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_1.Left + 30 = ctrl3.Left And triangle6_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rejection for the raised position, using the same odd-suffix rule.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Form for mode 3. Row 1 pairs chiffre2h with chiffre1b, row 2 reads chiffre3d with
            ' chiffre1g, and row 3 reads chiffre4h with chiffre1b, each gated by its flag.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Blanking follows the mode 3 flags, with the same layout as the other modes.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule, gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' If no mode snapped, triangle6_1 returns to triangle6_2's position. It was never disabled
        ' on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_1.Top = triangle6_2.Top
            triangle6_1.Left = triangle6_2.Left
        End If

        ' The counter grows by one for each successful snap. Every early Exit Sub above skips this
        ' step, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
