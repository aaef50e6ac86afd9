' Handles the release of the draggable triangle45_2 piece on Panel1: it tries to snap the piece
' beside or under a piece already placed, checks colour matches and that no other piece fills the
' same slot, and then opens a calculseul form listing up to three operations built from the
' numbers on the touching edges. Three placement cases are tried in a fixed order, each only when
' the earlier ones snapped nothing, and each keeps its own trgN, trdN and trhN flags, which are
' reset on every release. Pieces are found by building names such as triangle12_3 and searching
' Panel1.Controls, and a disabled piece counts as already placed. Edge colours and numbers come
' from couleur_triangle and chiffrage, which read the shared couleur1 and chiffre fields; the code
' then reads couleur and chiffreg, chiffred or chiffreb. A rejected drop sends the piece back to
' triangle45_1's position and ends the handler, while a snap raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Case 1 puts the piece to the right of a placed piece, case 2 to its left, and case 3 under
    ''' it. Each case does a tolerant search for the first contact, exact searches for extra
    ''' contacts, an overlap check, and then the result form. Every Exit Sub below leaves before the
    ''' result form and the counter, so a rejected drop neither shows operations nor counts.
    ''' </summary>
    Private Sub triangle45_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_2.MouseUpEvent
        ' Button 2 is the right button and swaps in triangle45_3 at the front; button 1 is the
        ' left button and ends the drag. The checks below do not run after a right release.
        If e.button = 2 Then
            triangle45_2.Visible = False
            triangle45_3.Visible = True
            triangle45_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other non-right button code still runs the
        ' placement checks with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are read by every later test. Without this reset, flags from an earlier
        ' release could skip a case or fill rows that no longer apply.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values, reset on every release. Each output row pairs
        ' one of them with the number on the touching edge of a neighbour, for example chiffre1g =
        ' 2 with a left neighbour's value.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2
        '-------------------------vérif si triangle collé à droite-----------------------------------------
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each candidate name the whole of Panel1.Controls is walked. A name with no
                ' control behind it simply finds nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a placed piece. The drop only counts while
                        ' triangle45_2's Top is more than one triangle1_1 height above socle1's
                        ' Top.
                        If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". The length 12 only caps how much
                            ' is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read just after this call to judge whether the
                            ' neighbour's "d" edge accepts this piece.
                            couleur_triangle()
                            ' Tolerance window of ±10 pixels around the slot 30 pixels right of
                            ' the placed piece. For example, a piece at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 give 5 and −5, so the drop snaps to Left
                            ' 130, Top 200.
                            If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left + 30) <= 10 And triangle45_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 1 and 4 accept a join on this side. Any other
                                ' in-range piece sends triangle45_2 back and ends the handler at
                                ' once, even if a later piece in the scan would have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its input from chiffre and leaves the edge
                                    ' number in chiffred, which is copied before any later call
                                    ' can replace it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later exact-equality
                                    ' neighbour tests (Left ± 30, Top − 53) match whole pixels.
                                    triangle45_2.Top = ctrl.Top
                                    triangle45_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle45_2 as placed. This is the same
                                    ' Enabled = False test this handler uses to recognise other
                                    ' placed pieces.
                                    triangle45_2.Enabled = False
                                    ' The scan does not stop here. A later piece also within range
                                    ' of the new position can move the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back on triangle45_1's spot.
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '--------------------------------------vérif si triangle collé à gauche--------------------------------
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" edge of the neighbour is the one that touches this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Same row and exactly 30 pixels to the right. With triangle45_2
                                ' at Left 130, a neighbour at Left 160 and the same Top matches.
                                If triangle45_2.Left + 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                    ' Colours 2 or 4 are accepted here, mirroring the 1-or-4 rule
                                    ' used for "d" edges.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        ' The snap above disabled the piece, so it is re-enabled
                                        ' as well as moved back. Otherwise it would stay marked as
                                        ' placed at its old spot.
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '--------------------------vérif si triangle collé au dessous--------------------------------
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then
                                    ' A "b" edge accepts any of colours 1 to 4. Any other value
                                    ' rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '------------------------------vérif s'il y a déjà un triangle collée au dessus------------------------------
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Two pieces on identical Top and Left means the slot is already
                            ' taken, so the drop is undone.
                            If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                triangle45_2.Enabled = True
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                triangle45_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '---------------------------------affichage du résultat<<
        If trg1 = 1 Then
            Dim cal As New calculseul
            cal.Show()
            'modif texte---------------------------------
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre1g = 2 and chiffre2d =
                ' 1 the row reads 2 - 1, and with chiffre2d = 6 it reads 6 - 2.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd gives a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, and each operand
                ' order can appear.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so 8 and 2 always show
                ' as 8 : 2.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's "g" number (chiffre3g) with this piece's chiffre1d
            ' = 8.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the number read from the same-column neighbour (chiffre4b) with
            ' chiffre1h = 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4b
                    cal.chiffre6.Text = chiffre1h
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = ":"
                End If
            End If


            ' Rows with no contact show "/" and their result box is disabled, so only found rows
            ' can be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If

            ' The total is disabled only when rows 2 and 3 are both missing. With one extra row it
            ' stays open.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each present row gets a nombrechiffre multiplier label.
            ' Row 1's labels are always set, and the others only for rows that exist.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '---------------------------------vérif si triangle collé à gauche ou droite-----------------------------------------
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 window, but centred 30 pixels left of the placed piece.
                                ' A piece at Left 100 accepts drops at Left 60 to 80 and snaps
                                ' them to 70.
                                If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left - 30) <= 10 And triangle45_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The touching edge is the neighbour's "g" side, so colours 2
                                    ' or 4 accept it, as in case 1's second check.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_2.Top = ctrl.Top
                                        triangle45_2.Left = ctrl.Left - 30
                                        triangle45_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and nowhere in this handler is it
                                        ' cleared. It keeps its value across later releases unless
                                        ' other code resets it.
                                        gauche = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '------------------vérif si triangle collé à gauche -------------
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle45_2 snapped to Left 70, a neighbour at Left 40
                                    ' and the same Top matches.
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '************vérif si triangle collé au dessous*********
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '************vérif si triangle collé dessus*******************
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '************************affichage du resultat
            If trg2 = 1 Then
                Dim cal As New calculseul
                cal.Show()
                'modif texte------------------------------------
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first, so with chiffre1d = 8 and chiffre2g = 3 the row reads 8 - 3.
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = ":"
                End If
                'ligne 2.....................................................................
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                'ligne 3...............................................................................
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cal.chiffre5.Text = chiffre4b
                            cal.chiffre6.Text = chiffre1h
                        Else
                            cal.chiffre5.Text = chiffre1h
                            cal.chiffre6.Text = chiffre4b
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                'si une ligne ou un chiffre est manquant
                If trd2 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in case 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '---------------------------------vérif si triangle collé à gauche ou droite ou dessous et len même temps-----------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Vertical window: Top − ctrl.Top − 53 and the Left difference
                                ' must both be within ±10. A piece at Top 100, Left 100 with a
                                ' drop at Top 160, Left 95 gives 7 and −5, and the drop snaps to
                                ' Top 153, Left 100.
                                If triangle45_2.Top - ctrl.Top - 53 <= 10 And triangle45_2.Top - ctrl.Top - 53 >= -10 And triangle45_2.Left - ctrl.Left <= 10 And triangle45_2.Left - ctrl.Left >= -10 Then
                                    ' The touched "b" edge accepts any of colours 1 to 4, as in
                                    ' the column checks of the other cases.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping to exactly 53 below makes the Left ± 30 tests
                                        ' that follow compare whole positions.
                                        triangle45_2.Top = ctrl.Top + 53
                                        triangle45_2.Left = ctrl.Left
                                        triangle45_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '************vérif si triangle collé à droite*******
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '************vérif si triangle collé MEME LIGNE*******
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_2.Left + 30 = ctrl3.Left And triangle45_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '************vérif si triangle collé dessus*******************
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '---------------------------------affichage du résultat<<
            If trg3 = 1 Then
                Dim cal As New calculseul
                cal.Show()
                'modif texte---------------------------------
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2b
                    cal.chiffre2.Text = chiffre1h
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction or division the larger of chiffre2b and chiffre1h = 2 is
                    ' shown first.
                    If chiffre2b > chiffre1h Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cal.chiffre1.Text = chiffre2b
                        cal.chiffre2.Text = chiffre1h
                    Else
                        cal.chiffre1.Text = chiffre1h
                        cal.chiffre2.Text = chiffre2b
                    End If
                    cal.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's number with chiffre1g = 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                'ligne 3...............................................................................
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4g
                        cal.chiffre6.Text = chiffre1d
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cal.chiffre5.Text = chiffre4g
                            cal.chiffre6.Text = chiffre1d
                        Else
                            cal.chiffre5.Text = chiffre1d
                            cal.chiffre6.Text = chiffre4g
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are filled with "/" and disabled, as in the other cases.
                If trd3 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If

                ' Multiplier labels for case 3, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped in any case, so the piece returns to triangle45_1's position. Its
        ' Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_2.Top = triangle45_1.Top
            triangle45_2.Left = triangle45_1.Left
        End If

        ' Reached only when no step exited. Each successful release adds exactly one to
        ' compteurtriangle and shows it in compteur, whichever case placed the piece.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
