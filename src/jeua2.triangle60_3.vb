' Snaps the draggable triangle60_3 piece on Panel1 to a triangle that is already placed, checks
' the colour codes of the sides that touch, and then opens a calculseul window filled with pairs
' of operands. Candidate anchors are the disabled controls named triangle<n>_2, _4 or _6. Each row
' runs the same steps in order: snap to an anchor, check the neighbouring sides, reject an exact
' overlap with an odd-numbered placed triangle, then build the exercise. The form-level flags
' trg/trd/trh and the chiffre values carry the scan results to the code that fills the window, so
' every scan must finish before the window is filled. A rejected drop moves the piece back to
' triangle60_2's position.
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mouse-up handler for triangle60_3. A right click (button 2) swaps it for triangle60_4, and a
    ''' left click (button 1) ends the drag. Every other release then tries to attach the piece to
    ''' an already placed triangle in three passes: to the right of one, to the left of one, then by
    ''' height. A later pass runs only if the earlier ones found no anchor.
    ''' </summary>
    Private Sub triangle60_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_3.MouseUpEvent
        ' Button 2 switches to the triangle60_4 control. BringToFront puts that control on top of
        ' its siblings' z-order, so it draws over them and takes their clicks. Exit Sub skips
        ' every placement check for this release.
        If e.button = 2 Then
            triangle60_3.Visible = False
            triangle60_4.Visible = True
            ' The swap happens before any flag is reset, so this release leaves no placement
            ' result behind.
            triangle60_4.BringToFront()
            Exit Sub
        End If
        ' A left release clears the drag flag but does not return. It falls through into the same
        ' placement search as the other buttons.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine result flags are zeroed on every release. The rows below choose their branches
        ' only from these flags, so a value left over from an earlier drop would open a
        ' calculation window or bump the counter for nothing.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's fixed operands. Each one is paired in the window with a value read
        ' from a neighbour: chiffre1g with a "d" value, chiffre1d with a "g" value and chiffre1b
        ' with an "h" value.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 7


        ' boucle tout les triangles de la ligne en haut ou de la descente des triangles superieures

        For a = 1 To 61
            ' Only anchors whose names end in _2, _4 or _6 are candidates. With a from 1 to 61
            ' this builds names such as "triangle12_4", and the inner For Each checks each name
            ' against every control on Panel1, which makes 183 full passes over the panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, the same state this handler gives
                        ' triangle60_3 when it snaps. Its Top must also lie above socle1.Top minus
                        ' one triangle1_1 height. Example: socle1.Top 500 and height 60 give a
                        ' limit of 440, so an anchor at Top 440 or lower on screen is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle12_4" gives the key "coul12_4d". The "d" key is read
                            ' because the piece is tested 30 px to the anchor's right. couleur1 is
                            ' set before couleur_triangle() runs and couleur is tested after it,
                            ' and that order is required.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a tolerant snap test: both offsets must be within ±10 px of
                            ' the spot 30 px right of the anchor at the same Top. Example: an
                            ' anchor at Left 100, Top 200 and a piece released at Left 128, Top
                            ' 205 give offsets -2 and 5. The piece qualifies and is placed at
                            ' exactly 130, 200.
                            If (triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10) And (triangle60_3.Left - (ctrl.Left + 30) <= 10 And triangle60_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only colour codes 2 and 4 are accepted on this side. Any other
                                ' code from an anchor within tolerance sends the piece back and
                                ' ends the handler, so no later row is tried.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre uses the same key as couleur1. chiffred is read
                                    ' straight after chiffrage() and copied into chiffre2d, which
                                    ' keeps this anchor's value apart from the chiffred read later
                                    ' by the second row's neighbour scan.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves onto the exact grid spot and is disabled, so
                                    ' later scans see it like any other placed triangle. The For
                                    ' Each keeps going after a match, so another anchor in scan
                                    ' order within tolerance of the new spot re-snaps it and
                                    ' overwrites chiffre2d.
                                    triangle60_3.Top = ctrl.Top
                                    triangle60_3.Left = ctrl.Left + 30
                                    triangle60_3.Enabled = False
                                    ' trg1 both marks the snap and unlocks the two neighbour
                                    ' checks, the window, and the skipping of the second and third
                                    ' rows.
                                    trg1 = 1

                                Else
                                    ' On rejection the piece takes triangle60_2's Top and Left as
                                    ' its return position. Unlike in the neighbour checks below,
                                    ' Enabled is left as it is here.
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' The right-neighbour check runs only after a snap, because it compares exact positions
        ' with the snapped coordinates. A match needs a placed triangle at exactly Left + 30 and
        ' the same Top. The socle1 filter does not apply here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" key is read because the neighbour sits to
                                ' the piece's right.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                If triangle60_3.Left + 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then

                                    ' Codes 1 to 4 are accepted. Any other code undoes the
                                    ' placement: the piece goes back and is enabled again, because
                                    ' the first pass already disabled it. Exit Sub also skips the
                                    ' window and the counter.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' chiffreg is copied into chiffre3g right after
                                        ' chiffrage(). The window later pairs it with chiffre1d in
                                        ' the second operand row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True


                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' In the below check the neighbour must be exactly 53 px lower at the same Left. Example:
        ' a piece snapped at Top 200, Left 130 matches a placed triangle at Top 253, Left 130, and
        ' that triangle's "h" key is read.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()


                                If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                    ' Only codes 3 and 4 are accepted from the triangle below. The
                                    ' value kept in chiffre4h feeds the third operand row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' This overlap guard runs whether or not the first row found an anchor. It scans the odd
        ' suffixes _1, _3 and _5, which include triangle60_3 itself; once snapped the piece is
        ' disabled and would match itself, so its name is excluded. A placed triangle at exactly
        ' the same Top and Left sends the piece back before any window opens or the counter moves.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                triangle60_3.Enabled = True
                                triangle60_3.Top = triangle60_2.Top
                                triangle60_3.Left = triangle60_2.Left
                                triangle60_3.Enabled = True


                                Exit Sub
                            End If
                        End If

                    End If

                Next
            Next
        Next
        ' This builds the exercise window for a first-row snap. The new calculseul form is shown
        ' without waiting and its fields are filled after Show. Each operand row joins one
        ' neighbour value with one of this piece's fixed values.
        If trg1 = 1 Then

            Dim calcul As New calculseul()


            calcul.Show()

            ' operation chooses the sign and the order. For "+" the anchor's value comes first.
            ' Example: chiffre2d 3 gives "3 + 5".
            If operation = 1 Then ' (choix de l'operation)
                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d 3 against chiffre1g
                ' 5 fails the test, so the row reads "5 - 3".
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

                ' Randomize reseeds from the system timer. Int((2 * Rnd()) + 1) can only give 1 or
                ' 2 because Rnd lies in [0, 1). Example: Rnd 0.7 gives Int(2.4) = 2, so the
                ' piece's value comes first; Rnd 0.3 gives Int(1.6) = 1 and keeps the anchor's
                ' value first.
                mul = 1 * Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"



            End If


            ' The second operand row is filled only when a right neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same rule for each operation.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g

                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre3g 4 against chiffre1d 2 passes the test, so the row reads
                    ' "4 - 2".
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

                    mul = 1 * Int((2 * Rnd()) + 1)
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
            ' The third operand row is filled only when the triangle below matched. It pairs
            ' chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h

                    calcul.chiffre6.Text = chiffre1b

                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre4h 9 against chiffre1b 7 passes, so the row reads "9 - 7". A
                    ' value of 7 or less puts chiffre1b first.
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

                    mul = 1 * Int((2 * Rnd()) + 1)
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
            ' Rows without a neighbour get "/" in every field and their answer box disabled, so
            ' the window only asks for rows that were actually formed.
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
            ' With neither neighbour there is nothing to add up, so the total box is disabled too.
            ' One neighbour is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"

                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets a multiplier label, for example
            ' "10 x" when nombrechiffre is 10. m1/m2 are always set, while m3/m4 and m5/m6 follow
            ' the same flags as their operand rows.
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

        'boucle tous les triangles de la ligne en bas ou la remontée des triangles superieures

        If trg1 = 0 Then

            ' The second row is tried only when the first found no anchor, and here the piece
            ' snaps 30 px to the anchor's left. Example: an anchor at Left 100, Top 200 and a
            ' piece at Left 75, Top 195 give offsets 5 and -5, so the piece lands at 70, 200.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "g" key is read because the piece is tested to its
                                ' left, and codes 1 to 4 are accepted.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10) And (triangle60_3.Left - (ctrl.Left - 30) <= 10 And triangle60_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's value goes to chiffre2g. The window pairs
                                        ' it with chiffre1d rather than chiffre1g.
                                        chiffre2g = chiffreg
                                        triangle60_3.Top = ctrl.Top
                                        triangle60_3.Left = ctrl.Left - 30
                                        triangle60_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side snap.
                                        gauche = 1
                                    Else
                                        ' A wrong code on an anchor within tolerance returns the
                                        ' piece and stops, so the third row is never tried.
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The neighbour must be exactly 30 px to the left at the same Top. Its "d" key must
            ' give 2 or 4, the rule the first row applies to an anchor's "d" side, and its value
            ' becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            ' The piece is enabled again here because the side
                                            ' snap above already disabled it.
                                            triangle60_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same below check as in the first row, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap guard as after the first row. It runs only inside this
            ' branch, after a left-side snap or after no snap at all.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub

                                End If
                            End If


                        End If

                    Next
                Next
            Next

            ' The window for a left snap changes the pairings: chiffre2g goes with chiffre1d and
            ' chiffre3d with chiffre1g. The below row still uses chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calcul As New calculseul()

                calcul.Show()

                ' Example for operation 1: chiffre2g 4 gives "4 + 2".
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g

                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g 1 against chiffre1d 2 fails the test, so the row reads "2
                    ' - 1".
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

                    ' This is the same 1-or-2 coin as in the first window, drawn again for each
                    ' row, so each row's order is chosen on its own.
                    mul = 1 * Int((2 * Rnd()) + 1)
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
                ' The second operand row is filled only when the left neighbour matched, and it
                ' shows chiffre3d next to chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre3d 8 against chiffre1g 5 passes, so the row reads "8 -
                        ' 5".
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

                        mul = 1 * Int((2 * Rnd()) + 1)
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
                ' The third operand row depends on trh2 and uses the same values as the first-row
                ' window's third row.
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

                        mul = 1 * Int((2 * Rnd()) + 1)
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
                ' Blanking and multiplier labels follow trd2 and trh2 exactly as the first window
                ' follows trd1 and trh1.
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


        'La troisieme ligne
        If trg1 = 0 And trg2 = 0 Then
            ' The third row is tried only when neither side snap found an anchor, and the piece
            ' must sit 53 px above an anchor at the same Left. The test adds 53 to the Top offset,
            ' so a piece at Top 250 over an anchor at Top 300 gives 3, which is within ±10, and
            ' the piece is placed at 247.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" key is read and only codes 3 or 4 are accepted.
                                ' The value is kept in chiffre2h and later paired with chiffre1b.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                If (triangle60_3.Top - ctrl.Top + 53 <= 10 And triangle60_3.Top - ctrl.Top + 53 >= -10) And (triangle60_3.Left - ctrl.Left <= 10 And triangle60_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle60_3.Top = ctrl.Top - 53
                                        triangle60_3.Left = ctrl.Left
                                        ' Disabling the piece lets the exact-position neighbour
                                        ' scans and the overlap guard treat it as placed.
                                        triangle60_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-neighbour check for this row uses the same "d" rule and 30 px offset as the
            ' second row and writes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-neighbour check takes the colour from the neighbour's "g" key and accepts
            ' codes 1 to 4. A match sets trd3 just as the left neighbour does, and a wrong code
            ' undoes the placement.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle60_3.Left + 30 = ctrl3.Left And triangle60_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap guard, run after a third-row snap or after no snap at all.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' In the window for a third-row snap, the first operand row pairs chiffre2h with
            ' chiffre1b and the second row pairs chiffre3d with chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then


                Dim calcul As New calculseul()

                calcul.Show()

                If operation = 1 Then

                    ' Example for operation 1: chiffre2h 6 gives "6 + 7".
                    calcul.chiffre1.Text = chiffre2h

                    calcul.chiffre2.Text = chiffre1b

                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h 6 against chiffre1b 7 fails, so the row reads "7 - 6".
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

                    mul = 1 * Int((2 * Rnd()) + 1)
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

                        mul = 1 * Int((2 * Rnd()) + 1)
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

                        mul = 1 * Int((2 * Rnd()) + 1)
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
                ' Blanking follows trd3 and trh3 in the same way as in the earlier windows.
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
                ' The multiplier labels follow the same rules as in the other two windows.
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


        ' Any row that found an anchor adds one placed triangle, and the new total is shown in
        ' compteur. Rejected or overlapping drops left through Exit Sub earlier and never get
        ' here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor in any row the piece goes back to triangle60_2's position. No flag was
        ' set, so no window opened and the counter stays the same.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_3.Top = triangle60_2.Top
            triangle60_3.Left = triangle60_2.Left
        End If

    End Sub

End Class
