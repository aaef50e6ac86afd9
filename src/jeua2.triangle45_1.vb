' Handles the mouse release of the draggable piece triangle45_1 and decides whether it may stay
' where it was dropped beside pieces already placed in Panel1. It tries three placements in turn:
' 30 px to the right of a placed piece, 30 px to its left, then 53 px above it. The first one that
' succeeds snaps the piece into place and disables it. That attempt then looks for a second and a
' third touching piece, rejects a drop onto an occupied spot, and opens a calculseul window. The
' window pairs each touching number with this piece's own numbers, using the operation held in the
' shared operation field. A colour mismatch or a drop near nothing sends the piece back to
' triangle45_2's coordinates, and a success increments compteurtriangle.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Event raised by the AxTransPicture ActiveX wrapper, which reports the button as an integer
    ''' in e.button. The handler works almost entirely on class-level fields (the tr flags, the
    ''' chiffre values, couleur, operation), so other handlers see what it leaves behind.
    ''' </summary>
    Private Sub triangle45_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_1.MouseUpEvent
        ' Button 2 is the right button. The handler stops here, so the rest does not run with
        ' triangle45_1 hidden.
        If e.button = 2 Then
            ' retourne a la position initiale
            triangle45_1.Visible = False
            ' BringToFront raises triangle45_2 to the top of its container's z-order, so the
            ' reappearing piece is not drawn behind pieces that overlap it.
            triangle45_2.Visible = True
            triangle45_2.BringToFront()
            Exit Sub
        End If

        ' Any other button value, such as the middle button, skips this line but still runs the
        ' whole placement logic below.
        If e.button = 1 Then
            ' Only the left button clears _mouseDown; nothing else in this handler reads it.
            _mouseDown = False

        End If

        ' initialisation des variables
        trg1 = 0
        ' These are fields, not locals, so they must be zeroed on every release. Without this, a 1
        ' left from an earlier drop would block the second and third attempts, which run only
        ' while the earlier flags are 0. It would also fill rows of the calculation window with
        ' stale numbers.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried by this piece. Each is the second operand of one row in the
        ' calculation window, paired with the number read from a neighbour.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2
        ' 61 × 3 candidate names are built (suffixes 2, 4 and 6). Each name is compared with every
        ' control in Panel1 by exact Name, so a name with no matching control simply finds
        ' nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Mid from position 9 drops the eight letters of "triangle". For "triangle12_4" it
                ' yields "12_4", and a length of 12 only caps how much is taken.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' The searches in this handler treat disabled controls as placed pieces.
                        ' The height test keeps only pieces whose Top is above the base by at
                        ' least one triangle height. For example, with socle1.Top = 500 and a
                        ' height of 53, ctrl.Top must be less than 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' For "triangle12_4" this gives "coul12_4d". couleur1 is set before
                            ' couleur_triangle() runs and couleur is tested after it, so that
                            ' order must be kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 px on both axes of the point (ctrl.Top,
                            ' ctrl.Left + 30). Example: ctrl at Left 200, Top 100 and a drop at
                            ' Left 236, Top 94 gives differences of 6 and -6, so the piece snaps
                            ' to (230, 100).
                            If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And triangle45_1.Left - (ctrl.Left + 30) <= 10 And triangle45_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Every couleur value from 1 to 4 passes here. Any other value,
                                ' such as 0, rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre names the value wanted. After chiffrage() returns,
                                    ' the number is read from chiffred and copied to chiffre2d
                                    ' before another chiffrage() call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the later
                                    ' neighbour and overlap searches compare positions with strict
                                    ' equality, not a tolerance.
                                    triangle45_1.Top = ctrl.Top
                                    triangle45_1.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed for these same
                                    ' searches.
                                    triangle45_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection returns the piece to triangle45_2's coordinates
                                    ' and leaves the handler, so no counter update happens and no
                                    ' calculation window opens.
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' on recherche triangle defini comme DG

        If trg1 = 1 Then
            ' Runs only after the first contact has snapped the piece, so the exact-equality tests
            ' below use the snapped coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' For this second contact the neighbour's colour key ends in "g"
                                ' instead of "d".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px further right on the same
                                ' row. With the piece at Left 230, Top 100, only a placed piece at
                                ' (260, 100) qualifies.
                                If triangle45_1.Left + 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                    ' This side accepts only colours 2 and 4, which is narrower
                                    ' than the 1–4 accepted for the first contact.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        ' The piece was disabled when it snapped, so it must be
                                        ' re-enabled here. Otherwise it would stay locked at the
                                        ' return spot and still count as placed.
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If
        ' on recherche triangle defini comme Hg

        If trg1 = 1 Then
            ' Third contact: a placed piece exactly 53 px lower in the same column, keyed with the
            ' "h" suffix.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: with the piece at (230, 100), only a placed piece at
                                ' Left 230, Top 153 matches.
                                If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                    ' Only colours 1 and 4 are accepted for a contact below.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap guard, using the odd suffixes 1, 3 and 5. It runs even when no contact was
        ' found. triangle45_1 itself is among these names (45, 1), so it is excluded by name
        ' below.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' A placed odd piece at exactly the same Top and Left means the spot
                            ' is taken. The drop is undone before any window opens or any count
                            ' changes.
                            If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                triangle45_1.Enabled = True
                                triangle45_1.Top = triangle45_2.Top
                                triangle45_1.Left = triangle45_2.Left
                                triangle45_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' compose le calcul avec triangle a gauche
        'l'affichage des calculs est gere par le sub chiffre multiple
        ' on traite selon l'orientation de chaque triangle, en premier triangle a gauche 
        '  pour triangle defini gauche on verifie triangle Hg et DG si detecte chiffre enregistre

        If trg1 = 1 Then
            ' A new calculseul window is created on every successful drop. Show() is modeless, so
            ' the code keeps running and fills the labels after the window appears.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation values 1, 2, 3 and 4 give "+", "-", "x" and ":". Any other value leaves
            ' the first row's numbers and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first, so the difference is never negative. Example:
                ' chiffre2d = 5 and chiffre1g = 2 gives "5 - 2", while chiffre2d = 1 gives "2 -
                ' 1". When the numbers are equal, the else branch puts chiffre1g first.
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
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, 0.7 gives 2.4, which becomes 2 and puts chiffre1g first.
                ' Randomize reseeds from the system timer.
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
                ' As with subtraction, the larger number becomes the dividend. Example: 8 and 3
                ' show as "8 : 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only if the contact 30 px further right was found. It pairs
            ' that neighbour's number with this piece's chiffre1d (8).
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
            ' The third row pairs the number of the piece below with chiffre1b (2).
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
            ' With no second contact, "/" fills the row and its answer box is disabled, so no
            ' result can be typed for a pair that does not exist.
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
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' extra row, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a multiplier label. Example:
            ' nombrechiffre = 3 shows "3 x". Rows without a contact get no label.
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

        ' on recherche triangle defini comme DG
        If trg1 = 0 Then
            ' Second attempt, reached only when the first found no contact. The mirror position is
            ' used: the piece must sit near 30 px to the left of a placed piece, whose "g" colour
            ' key is read.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 165, Top
                                ' 105 gives differences of -5 and 5, so the piece snaps to (170,
                                ' 100).
                                If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And triangle45_1.Left - (ctrl.Left - 30) <= 10 And triangle45_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Only colours 2 and 4 are accepted on this side, matching the
                                    ' "g" rule used in the first attempt.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_1.Top = ctrl.Top
                                        triangle45_1.Left = ctrl.Left - 30
                                        triangle45_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' on recherche triangle defini comme DG
            If trg2 = 1 Then
                ' The second contact is a placed piece exactly 30 px further left of the snapped
                ' piece, on the same Top, keyed with "d".
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        ' Every couleur from 1 to 4 passes, so a mismatch here
                                        ' comes only from a value outside that range.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            ' Re-enabling undoes the disable done at the snap, as
                                            ' in the first attempt.
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' On recherche si triangle defini comme Hg
            If trg2 = 1 Then
                ' Same test as in the first attempt for a piece 53 px below. It writes the shared
                ' chiffre4h, which the third row displays.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same occupied-spot guard as before, now checked against the position from the
            ' second attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Compose le calcul avec triangle a droite car non trouve triangle a gauche (triangle45 prend une autre couleur)
            ' L'affichage des calculs est gere par le sub chiffre multiple
            If trg2 = 1 Then
                ' Here the neighbour's "g" number (chiffre2g) is paired with this piece's
                ' chiffre1d (8). The second row pairs chiffre3d with chiffre1g (2), which is the
                ' reverse of the first attempt.
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 3 against chiffre1d = 8 gives "8 - 3".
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
                    ' This picks 1 or 2 exactly as in the first attempt, deciding which factor is
                    ' shown first.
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

                ' The second row is filled only when the piece further left was found (trd2).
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
                ' The third row uses the same chiffre4h and chiffre1b pairing as the first
                ' attempt.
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
                ' Any row without a contact shows "/" and its answer box is disabled.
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
                ' The total is disabled only when neither extra contact exists.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier labels are written only for the rows that were actually filled.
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

        ' Third attempt, tried only when neither side contact matched. The piece must sit near 53
        ' px above a placed piece, whose "h" colour key is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: a drop at Top 100 over a piece at Top 150 gives 100 -
                                ' 150 + 53 = 3, which is within ±10. The piece then snaps to Top
                                ' 97.
                                If triangle45_1.Top - ctrl.Top + 53 <= 10 And triangle45_1.Top - ctrl.Top + 53 >= -10 And triangle45_1.Left - ctrl.Left <= 10 And triangle45_1.Left - ctrl.Left >= -10 Then
                                    ' Only colours 1 and 4 are accepted, the same rule used for a
                                    ' contact below in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap subtracts exactly 53, so a later exact-position
                                        ' check sees the piece 53 px above ctrl.
                                        triangle45_1.Top = ctrl.Top - 53
                                        triangle45_1.Left = ctrl.Left
                                        triangle45_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' on recherche triangle defini comme Hg
            If trg3 = 1 Then
                ' Looks for a placed piece exactly 30 px further left on the snapped row, keyed
                ' with "d". On a match it sets trd3 so the second row can be filled.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed piece exactly 30 px further right, keyed with "g". A colour other
            ' than 2 or 4 reverts and re-enables the piece.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle45_1.Left + 30 = ctrl3.Left And triangle45_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' Occupied-spot guard for the third attempt. It undoes the snap and leaves before any
            ' window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the number of the piece below (chiffre2h) with chiffre1b (2).
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 6 against chiffre1b = 2 with operation 2 gives "6 - 2".
                    ' With chiffre2h = 1 it gives "2 - 1".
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
                    ' This gives 1 or 2, choosing which factor is shown first in a multiplication
                    ' row.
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

                ' The second row pairs chiffre3d with chiffre1g (2) when trd3 is set.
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
                ' Missing rows show "/" and their answer boxes are disabled, the same as in the
                ' other attempts.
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
                ' Multiplier labels are added only for the rows that were filled.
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

        ' Any of the three attempts counts as one placed piece. Drops rejected earlier never get
        ' here, because they leave through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The integer count is converted implicitly to the label text.
            compteur.Text = compteurtriangle
        End If
        ' No placed piece was within range of any attempt. The piece goes back to triangle45_2's
        ' coordinates and stays enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_1.Top = triangle45_2.Top
            triangle45_1.Left = triangle45_2.Left
        End If

    End Sub

End Class
