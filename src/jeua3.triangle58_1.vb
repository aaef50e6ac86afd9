' Handles the mouse release on a draggable tile, triangle58_1, inside Panel1. A right click swaps
' in triangle58_2; a left release tries to snap the tile next to an already placed, disabled tile,
' in one of three positions tried in order: right of it, left of it, then above it. For each
' position the code sets couleur1 and calls couleur_triangle, then tests couleur to decide whether
' the edges may touch. It sets chiffre and calls chiffrage to read edge numbers into shared
' fields, then checks the remaining sides and whether the tile overlaps another one. A fully
' accepted drop opens a calculseul window with up to three arithmetic rows and bumps the counter;
' a rejected one sends the tile back to triangle58_2's position.
Imports System.Windows.Forms.Control
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as one pass with early exits. Phase flags trg1, trg2 and trg3 record which anchor
    ''' position matched. trd and trh flags record which extra sides also matched, and so which rows
    ''' of the calculation window get filled. Every Exit Sub below leaves before the counter and the
    ''' window, so any rejection cancels the whole drop.
    ''' </summary>
    Private Sub triangle58_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_1.MouseUpEvent
        ' A right click swaps triangle58_1 for triangle58_2 and brings that one to the front. The
        ' rest of the handler does not run afterwards.
        If e.button = vbRightButton Then
            triangle58_1.Visible = False
            triangle58_2.Visible = True
            triangle58_2.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown; a middle or other button release leaves it
        ' unchanged but still runs the snapping logic below.
        If e.button = vbLeftButton Then

            _mouseDown = False
        End If

        ' All nine flags start at zero on every release, so matches from an earlier drop cannot
        ' select a phase or fill a row in this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the moving tile's own edge values, fixed constants for this tile. Each is
        ' paired in the window with the number read from whichever placed tile touches that edge.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 1

        ' Phase 1 looks for an anchor the tile can sit to the right of. It builds 183 names,
        ' triangle1_2 up to triangle61_6 with even suffixes only, and finds each one by scanning
        ' every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles, and only those whose Top
                        ' is above socle1.Top by more than one tile height; tiles lower than that
                        ' are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", and a
                            ' length of 12 takes the rest of the name. For example, "triangle12_4"
                            ' gives "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested only after this call and only for the control
                            ' whose name was just put into couleur1. It is recomputed for every
                            ' candidate, including ones that turn out to be out of range.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor. Example: anchor at Left 100, Top 200, tile
                            ' released at Left 135, Top 195; 135 - 130 = 5 and 195 - 200 = -5,
                            ' both in range.
                            If triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10 And triangle58_1.Left - (ctrl.Left + 30) <= 10 And triangle58_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Any couleur value from 1 to 4 allows this side; any other value
                                ' rejects the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the name from chiffre, and its result is
                                    ' copied out of chiffred straight away, because later calls to
                                    ' chiffrage for other sides write to the shared chiffre fields
                                    ' again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact grid spot, Top 200 and Left 130 in the
                                    ' example above. The tile is then disabled so it counts as
                                    ' placed. The scan keeps going, so a later anchor is tested
                                    ' against this snapped position.
                                    triangle58_1.Top = ctrl.Top
                                    triangle58_1.Left = ctrl.Left + 30
                                    triangle58_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejected anchor puts the tile back where triangle58_2 is
                                    ' and ends the handler, with no counter change and no window.
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Once snapped, the right-hand neighbour is looked for by exact position, with no
        ' tolerance, since both tiles now sit on the same grid.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, neighbours are not filtered by their height
                            ' above socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The neighbour must share the tile's Top and sit exactly 30
                                ' pixels to the right; its "g" colour entry is the one checked.
                                If triangle58_1.Left + 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then

                                    ' This side is stricter than the anchor side: only couleur 3
                                    ' or 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The tile was disabled when it snapped, so it is enabled
                                        ' again here before going back, otherwise it would stay
                                        ' marked as placed.
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        triangle58_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Checks for a tile directly underneath: same Left, Top exactly 53 pixels lower, using its
        ' "h" colour entry.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: tile snapped at Top 200, Left 130; a placed tile at Top
                                ' 253, Left 130 matches.
                                If triangle58_1.Top + 53 = ctrl3.Top And triangle58_1.Left = ctrl3.Left Then

                                    ' Only couleur 2 or 4 allows the lower edge to touch.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        triangle58_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' The overlap check runs whether or not an anchor matched. It scans the odd-suffix names
        ' triangle1_1 to triangle61_5 and rejects the drop if any disabled one sits exactly where
        ' the tile now is.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The name test is needed because triangle58_1 is itself one of the
                            ' scanned names and, once snapped and disabled, sits exactly at its
                            ' own position; without it every snapped drop would be rejected.
                            If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                triangle58_1.Enabled = True
                                triangle58_1.Top = triangle58_2.Top
                                triangle58_1.Left = triangle58_2.Left
                                triangle58_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next


        ' Reached only if the anchor, both side checks and the overlap check all passed for phase
        ' 1.
        If trg1 = 1 Then


            ' A new calculseul window is created and shown for every accepted drop, and its labels
            ' are filled after it is already on screen.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves row 1 with whatever calculseul shows by default.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first. For example, values 8 and 1
                    ' give "8 - 1", never "1 - 8". With equal values the else branch runs and the
                    ' display is the same.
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

                        Call Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies in [1, 3) and Int gives 1 or 2. For example, Rnd = 0.7 gives 2.4,
                        ' so mul = 2 and the order is swapped.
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
                        If operation = 4 Then
                            ' Division uses the same larger-first rule as subtraction.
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


            ' Row 2 pairs the right neighbour's number chiffre3g with the tile's chiffre1d and is
            ' filled only when that neighbour was found.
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

                            Call Randomize()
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

            ' Row 3 pairs the lower neighbour's chiffre4h with the tile's chiffre1b and follows
            ' the same operation rules as rows 1 and 2.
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

                            Call Randomize()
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



            ' Rows with no matching neighbour show "/" in both operands and the result, and the
            ' result box is disabled so it cannot be filled in.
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
            ' The total shows "/" and is disabled only when both extra rows are empty; if either
            ' one was filled, the total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets the nombrechiffre prefix followed
            ' by " x". m1 and m2 are always set; m3 to m6 are set only for rows that were filled.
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

        ' Phase 2 runs only if no right-hand anchor was found. It looks for an anchor the tile can
        ' sit to the left of, using the anchor's "g" colour entry.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Accepts a drop within 10 pixels of the spot 30 pixels left of
                                ' the anchor. Example: anchor at Left 100, Top 200, tile at Left
                                ' 65, Top 205; 65 - 70 = -5 and 205 - 200 = 5, both in range.
                                If triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10 And triangle58_1.Left - (ctrl.Left - 30) <= 10 And triangle58_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Only couleur 3 or 4 allows this side; the value read into
                                    ' chiffre2g comes from chiffreg.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_1.Top = ctrl.Top
                                        triangle58_1.Left = ctrl.Left - 30
                                        triangle58_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase and is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next

            ' With the anchor on the right, the other side to check is the tile 30 pixels to the
            ' left, at the same Top, using its "d" colour entry.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle58_1.Left - 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then

                                        ' Any couleur from 1 to 4 accepts this neighbour, the same
                                        ' rule the "d" entry has in phase 1.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The lower neighbour check is the same as in phase 1 and writes to the same shared
            ' chiffre4h field.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle58_1.Top + 53 = ctrl3.Top And triangle58_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap rejection as in phase 1, applied to the phase 2 position; it also runs
            ' when no anchor matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next


            ' calcul2 pairs the anchor's chiffre2g with the tile's chiffre1d in row 1, the left
            ' neighbour's chiffre3d with chiffre1g in row 2, and chiffre4h with chiffre1b in row
            ' 3.
            If trg2 = 1 Then


                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            ' Randomize with no argument reseeds Rnd from the system timer before
                            ' each draw of mul.
                            Call Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If
                            calcul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Call Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g
                                Else
                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d
                                End If
                                calcul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul2.chiffre3.Text = chiffre3d
                                        calcul2.chiffre4.Text = chiffre1g
                                    Else
                                        calcul2.chiffre3.Text = chiffre1g
                                        calcul2.chiffre4.Text = chiffre3d
                                    End If
                                    calcul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Call Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b
                                Else
                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h
                                End If
                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul2.chiffre5.Text = chiffre4h
                                        calcul2.chiffre6.Text = chiffre1b
                                    Else
                                        calcul2.chiffre5.Text = chiffre1b
                                        calcul2.chiffre6.Text = chiffre4h
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                ' Unfilled rows and the total are blanked with "/" exactly as in the phase 1
                ' window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiple-digit prefixes follow the same rule as in the phase 1 window: rows
                ' 1 always, rows 2 and 3 only when filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Phase 3 runs only when neither side anchor matched. It looks for a placed tile the tile
        ' can sit directly above, using that tile's "h" colour entry.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Because of operator precedence, this reads (tile.Top - ctrl.Top)
                                ' + 53, so the tile must be within 10 pixels of 53 above the
                                ' anchor. Example: anchor Top 200, tile Top 150; 150 - 200 + 53 =
                                ' 3, in range, and Left must also be within 10.
                                If triangle58_1.Top - ctrl.Top + 53 <= 10 And triangle58_1.Top - ctrl.Top + 53 >= -10 And triangle58_1.Left - ctrl.Left <= 10 And triangle58_1.Left - ctrl.Left >= -10 Then

                                    ' Only couleur 2 or 4 lets the tile rest on this anchor.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 pixels above the anchor, at the same
                                        ' Left, and marks the tile as placed.
                                        triangle58_1.Top = ctrl.Top - 53
                                        triangle58_1.Left = ctrl.Left
                                        triangle58_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next

            ' Looks for a placed tile 30 pixels to the left at the same Top; any couleur 1 to 4
            ' accepts it and sets trd3.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle58_1.Left - 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Looks for a placed tile 30 pixels to the right at the same Top; only couleur 3 or 4
            ' accepts it. A match stores chiffre3g and sets trd3 as well.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle58_1.Left + 30 = ctrl3.Left And triangle58_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap rejection as in the other phases, checked at the phase 3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next


            ' calcul3 pairs the anchor's chiffre2h with the tile's chiffre1b in row 1 and
            ' chiffre3d with chiffre1g in row 2, using the same operation rules as the other
            ' windows.
            If trg3 = 1 Then


                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else
                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            Call Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2h
                                calcul3.chiffre2.Text = chiffre1b
                            Else
                                calcul3.chiffre1.Text = chiffre1b
                                calcul3.chiffre2.Text = chiffre2h
                            End If
                            calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b
                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Call Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g
                                Else
                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d
                                End If
                                calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul3.chiffre3.Text = chiffre3d
                                        calcul3.chiffre4.Text = chiffre1g
                                    Else
                                        calcul3.chiffre3.Text = chiffre1g
                                        calcul3.chiffre4.Text = chiffre3d
                                    End If
                                    calcul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Call Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b
                                Else
                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h
                                End If
                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul3.chiffre5.Text = chiffre4h
                                        calcul3.chiffre6.Text = chiffre1b
                                    Else
                                        calcul3.chiffre5.Text = chiffre1b
                                        calcul3.chiffre6.Text = chiffre4h
                                    End If
                                    calcul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Rows and total left unfilled are blanked with "/" and disabled, as in the other
                ' two windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Prefixes for calcul3 follow the same per-row rule as the other windows.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Any accepted phase adds exactly one to compteurtriangle, and the new count is shown in
        ' the compteur label. Rejected drops never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When nothing matched, the tile goes back to triangle58_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_1.Top = triangle58_2.Top
            triangle58_1.Left = triangle58_2.Left
        End If

    End Sub
End Class
