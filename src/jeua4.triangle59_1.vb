' Handles the mouse release on the draggable piece triangle59_1 inside Panel1: a right click swaps
' it for triangle59_2, and any other release tries to fit it against a piece already placed. Three
' placements are tried in order, each only if the earlier ones found nothing: 30 pixels right of
' an even-suffixed disabled piece, 30 pixels left of one, then 53 pixels above one. Each placement
' accepts a release within 10 pixels, snaps the piece exactly and disables it, then looks for
' further neighbours at exact offsets. The codes read from couleur after couleur_triangle() decide
' whether two sides may touch, and numbers obtained through chiffrage() become operands. A
' rejected drop sends the piece back to triangle59_2's position, while a successful one opens a
' calculseul window with one to three equations built from operation and increments the count
' shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    Private Sub triangle59_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_1.MouseUpEvent
        ' Right button (2) hides this piece and brings triangle59_2 to the front. The placement
        ' checks below do not run afterwards.
        If e.button = 2 Then
            triangle59_1.Visible = False
            triangle59_2.Visible = True
            triangle59_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. A release with any button other than 2
        ' still runs all of the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These flags are not declared in this method, so they still hold the previous drop's
        ' results until they are cleared here. Without this reset, the later If blocks and the
        ' counter would act on an old placement. The groups ending in 1, 2 and 3 belong to the
        ' right, left and above placements.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed operands for this piece's three sides, and each equation pairs one of
        ' them with a value read from a neighbour. For example, with operation = 1 and chiffre2d =
        ' 5, the first row reads 5 + 1.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        ' First attempt (right side). The loops build the 183 names triangle1_2 through
        ' triangle61_6, using even suffixes only, and compare each name against every control in
        ' Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name string is rebuilt for every pair of loop values. A control whose name
                ' matches no generated name is never considered.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control counts as placed. It must also lie above
                        ' socle1.Top minus one piece height to serve as an anchor for the first
                        ' snap, and the exact-offset neighbour checks further down have no such
                        ' height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so the
                            ' name triangle12_4 gives coul12_4d. couleur is read only after
                            ' couleur_triangle() has run with this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a window of 10 pixels either way around the spot 30 pixels
                            ' right of the anchor. With the anchor at Top 100 and Left 200, a
                            ' release at Top 106 and Left 238 passes (differences 6 and 8) and
                            ' snaps to Top 100, Left 230.
                            If (triangle59_1.Top - ctrl.Top <= 10) And (triangle59_1.Top - ctrl.Top >= -10) And (triangle59_1.Left - (ctrl.Left + 30) <= 10) And (triangle59_1.Left - (ctrl.Left + 30) >= -10) Then


                                ' All four codes 1 to 4 let the anchor's d side take this piece.
                                ' Any other code rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read after chiffrage() has run with chiffre set
                                    ' to the anchor's d name. The value is stored in chiffre2d for
                                    ' the first equation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_1.Top = ctrl.Top
                                    triangle59_1.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state the scans use
                                    ' to recognise placed pieces. The loops do not stop at a
                                    ' match, so the remaining names are still compared against the
                                    ' new position.
                                    triangle59_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to triangle59_2's spot, and the handler
                                    ' ends before any window opens or the counter changes.
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' The piece now sits at exact coordinates, so this check compares without tolerance. It
        ' looks for a disabled piece exactly 30 pixels to the right on the same row, read through
        ' that piece's g name.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle59_1.Left + 30 = ctrl2.Left) And (triangle59_1.Top = ctrl2.Top) Then

                                    ' Only codes 3 or 4 on the neighbour's g side allow contact.
                                    ' Otherwise the piece is sent back and re-enabled, because the
                                    ' snap above had disabled it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the left operand of the second
                                        ' equation.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The same approach is used for a disabled piece exactly 53 pixels below on the same
        ' column, read through its h name.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle59_1.Top + 53 = ctrl3.Top) And (triangle59_1.Left = ctrl3.Left) Then

                                    ' Only codes 2 or 4 on the lower piece's h side are accepted.
                                    ' Any other code undoes the snap and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next

        End If
        ' The drop is rejected if any disabled piece with an odd suffix (_1, _3 or _5) sits at
        ' exactly the same Top and Left. The name test skips triangle59_1 itself, because after a
        ' snap it is disabled and would always match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                ' Enabled is restored so the piece can be dragged again from
                                ' triangle59_2's position.
                                triangle59_1.Enabled = True
                                triangle59_1.Top = triangle59_2.Top
                                triangle59_1.Left = triangle59_2.Left
                                triangle59_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful right-side placement opens a new calculseul window. Show is modeless, so
        ' this code keeps running and fills the labels of that instance at once.
        If trg1 = 1 Then

            Dim calcul As New calculseul()
            calcul.Show()


            ' Row 1 pairs the anchor's value with chiffre1g. Addition keeps a fixed order, while
            ' subtraction and division put the larger number first. For example, chiffre2d = 3
            ' gives 3 - 1, and chiffre2d = 1 falls to the Else branch and gives 1 - 1. An
            ' operation outside 1 to 4 leaves the row's labels unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance,
                        ' choosing which operand is shown first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If
                        calcul.signe1.Text = "x"
                    Else
                        ' Division uses the same larger-first comparison as subtraction. Only the
                        ' sign differs.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only if the neighbour on the right was accepted. It pairs that
            ' neighbour's chiffre3g with the fixed chiffre1d, using the same ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g
                                calcul.chiffre4.Text = chiffre1d
                            Else
                                calcul.chiffre3.Text = chiffre1d
                                calcul.chiffre4.Text = chiffre3g
                            End If
                            calcul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' Row 3 uses the lower piece's value against the fixed chiffre1b. For example, with
            ' operation 2 and chiffre4h = 4, chiffre1b (9) is larger, so the row reads 9 - 4.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                Else

                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' A row with no neighbour is blanked with "/" and its result box disabled, so only the
            ' rows that exist can be answered.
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
            ' The total box is disabled only when both extra rows are missing, which leaves a
            ' single equation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the text nombrechiffre & " x" is written before the first
            ' row's operands. It is also written before the other rows' operands, but only for
            ' rows that are in use. For example, nombrechiffre = 2 gives "2 x".
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt (left side), reached only when no right-side snap happened. The same scan
        ' and height limit are used, but the target spot is 30 pixels left of the anchor, read
        ' through the anchor's g name.
        If trg1 = 0 Then



            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 pixel window now surrounds ctrl.Left - 30. An anchor at
                                ' Left 200 accepts releases from Left 160 to 180 and snaps the
                                ' piece to 170.
                                If (triangle59_1.Top - ctrl.Top <= 10) And (triangle59_1.Top - ctrl.Top >= -10) And (triangle59_1.Left - (ctrl.Left - 30) <= 10) And (triangle59_1.Left - (ctrl.Left - 30) >= -10) Then


                                    ' The anchor's g side takes this piece only for codes 3 or 4,
                                    ' which matches the rule used for g sides in the first
                                    ' attempt.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_1.Top = ctrl.Top
                                        triangle59_1.Left = ctrl.Left - 30
                                        triangle59_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement, and it is not
                                        ' among the values cleared at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' The neighbour on the left, exactly 30 pixels away on the same row, is read through
            ' its d name. Any code from 1 to 4 accepts it, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle59_1.Left - 30 = ctrl2.Left) And (triangle59_1.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in the first attempt and writes to the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle59_1.Top + 53 = ctrl3.Top) And (triangle59_1.Left = ctrl3.Left) Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as before is applied to the left-side position. It undoes
            ' the snap and re-enables the piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-side window. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The ordering and sign for each
            ' operation are the same as in the first window.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        ' For subtraction, the larger of the two values goes first. For example,
                        ' chiffre2g = 2 against chiffre1d = 3 shows 3 - 2.
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' Row 2 appears only when a piece was found exactly 30 pixels to the left.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else

                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' As in the first window, a missing row is shown as "/" and its answer box is
                ' disabled.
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


                ' The prefix from nombrechiffre applies to the first row and to any extra row
                ' whose flag is set.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If



            End If

        End If
        ' Third attempt (above), reached only when neither side snap succeeded. It looks for a
        ' placed anchor about 53 pixels below the released piece and checks that anchor's h name.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - ctrl.Top + 53 is zero when the piece is exactly 53 pixels
                                ' above ctrl. An anchor at Top 300 accepts releases from Top 237
                                ' to 257, with Left within 10 of ctrl.Left, and the snap sets Top
                                ' to 247.
                                If (triangle59_1.Top - ctrl.Top + 53 <= 10) And (triangle59_1.Top - ctrl.Top + 53 >= -10) And (triangle59_1.Left - ctrl.Left <= 10) And (triangle59_1.Left - ctrl.Left >= -10) Then


                                    ' The anchor's h side must carry code 2 or 4, and its value
                                    ' becomes chiffre2h for row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Subtracting 53 places the piece directly on top of the
                                        ' anchor. This is the same spacing the other placements
                                        ' look for below a piece.
                                        triangle59_1.Top = ctrl.Top - 53
                                        triangle59_1.Left = ctrl.Left
                                        triangle59_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If


                    Next

                Next
            Next


            ' After the snap above, side neighbours are looked up at exactly 30 pixels to the left
            ' (d name, codes 1 to 4) and, in the next block, 30 pixels to the right (g name, codes
            ' 3 or 4). Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle59_1.Left - 30 = ctrl2.Left) And (triangle59_1.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A neighbour on the right stores its value in chiffre3g, whereas the left neighbour
            ' above stores it in chiffre3d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle59_1.Left + 30 = ctrl3.Left) And (triangle59_1.Top = ctrl3.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the placement above. Row 1 pairs chiffre2h with chiffre1b, and row 2
            ' pairs chiffre3d with chiffre1g. Row 3 is filled only when trh3 is 1.
            If trg3 = 1 Then

                Dim calcul As New calculseul()
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The larger-first rule also applies here. For example, chiffre2h = 12
                        ' against chiffre1b = 9 gives 12 - 9.
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2h
                                calcul.chiffre2.Text = chiffre1b
                            Else
                                calcul.chiffre1.Text = chiffre1b
                                calcul.chiffre2.Text = chiffre2h
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul.chiffre1.Text = chiffre2h
                                    calcul.chiffre2.Text = chiffre1b
                                Else
                                    calcul.chiffre1.Text = chiffre1b
                                    calcul.chiffre2.Text = chiffre2h
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else

                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else

                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' The blanking of missing rows and of the total follows the same rules as in the
                ' other two windows.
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


                ' The prefix handling is the same as in the other windows, but it is keyed on the
                ' flags of this third placement.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If


        End If

        ' At most one of the three placement flags can be 1, because each later attempt runs only
        ' when the earlier ones found nothing. So a drop that reaches this point after a snap adds
        ' exactly one to compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' With no snap at all, the piece returns to triangle59_2's position. It was never disabled
        ' in this case, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_1.Top = triangle59_2.Top
            triangle59_1.Left = triangle59_2.Left

        End If


    End Sub

End Class
