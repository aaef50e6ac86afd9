' Handles the mouse release of the triangle27_1 piece on the seul form. It tries to snap the piece
' beside or above a piece already placed in Panel1, checks that the touching edge colours fit, and
' on success opens a calculseul form filled with sums built from the edge digits. Placed pieces
' are recognised as disabled controls named "triangle<n>_<k>". Every colour or digit lookup goes
' through shared fields: the key is written to couleur1 or chiffre, couleur_triangle or chiffrage
' is called, and couleur or chiffred/chiffreg/chiffreh is read straight after. Three anchoring
' modes run in order (right of a piece, left of a piece, above a piece), and the tr* flags they
' set decide which rows of the calculation form are filled; any colour mismatch or overlap sends
' the piece back to triangle27_2's position and ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle27_1. The flags and digits it uses are form
    ''' fields, so they are reset below on each call rather than carried over from a previous drop.
    ''' </summary>
    Private Sub triangle27_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_1.MouseUpEvent
        ' A right-click hides this piece and shows triangle27_2 in front. Every placement attempt is
        ' skipped, so the attachment scans below do not run.
        If e.button = 2 Then
            triangle27_1.Visible = False
            triangle27_2.Visible = True
            triangle27_2.BringToFront()
            Exit Sub
        End If


        ' Only a left release (button 1) clears _mouseDown; a button other than 1 or 2 reaches the
        ' scans below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which anchoring mode succeeded, and the trd* and trh* flags
        ' record whether an extra neighbour was found for that mode. All nine start at 0, so a
        ' failed drop leaves no row marked from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits on this piece's three edges: 5 on the g edge, 4 on the d edge and 7 on the
        ' b edge. Each one becomes the second operand of the row for the edge it lies on.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 7

        ' Mode 1 looks for a placed piece that this one can sit immediately to the right of. For
        ' each index from 1 to 61, names with suffix 2, 4 or 6 are checked, and for each name the
        ' whole Panel1.Controls collection is walked, so a name with no matching control simply
        ' matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Builds names such as "triangle27_2". The odd-suffixed name "triangle27_1" is
                ' never produced here, so this piece cannot anchor to itself.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. Only pieces whose Top lies
                        ' more than one triangle1_1 height above socle1.Top can be anchors; with
                        ' socle1.Top at 500 and a height of 50, ctrl.Top must be under 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Position 9 of the name is the first character after "triangle", and
                            ' length 12 takes the rest. For "triangle12_4", Mid returns "12_4", so
                            ' couleur1 becomes "coul12_4d", the key for that piece's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' Snap test: this piece's Top and Left must each be within 10 px of
                            ' the spot 30 px right of ctrl. With ctrl at Left 100 and Top 200, a
                            ' drop at Left 135 and Top 195 gives offsets of 5 and -5, so it passes
                            ' and snaps to (130, 200).
                            If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= (-10) And triangle27_1.Left - (ctrl.Left + 30) <= 10 And triangle27_1.Left - (ctrl.Left + 30) >= (-10) Then

                                ' A d edge accepts colour 2 or 4. Across this handler, colour 4
                                ' passes every edge check, while 1, 2 and 3 each fit only one kind
                                ' of edge (h, d and g respectively).
                                If couleur = 2 Or couleur = 4 Then

                                    ' The digit key is the same string as the colour key.
                                    ' chiffrage leaves the d-edge digit in chiffred, which is
                                    ' copied to chiffre2d before any later call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps exactly onto the computed spot and is
                                    ' disabled, which marks it as placed for later scans. The
                                    ' loops keep running after a match, so a later matching anchor
                                    ' would overwrite the position, chiffre2d and the flag.
                                    triangle27_1.Top = ctrl.Top
                                    triangle27_1.Left = ctrl.Left + 30
                                    triangle27_1.Enabled = False


                                    ' trg1 = 1 gates the neighbour scans and the calculation form
                                    ' for mode 1, and keeps modes 2 and 3 from running.
                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the piece returns to triangle27_2's
                                    ' position and the handler exits, so neither the counter nor a
                                    ' calculation form is touched for this drop.
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    Exit Sub


                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, this looks for a placed piece exactly 30 px to its right at the
        ' same Top. Equality replaces the 10 px tolerance because the snap produced exact
        ' coordinates. This scan has no socle1 condition, so any disabled piece can be a
        ' neighbour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour's g edge touches this piece's d edge, so the g key
                                ' is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' A neighbour placed by the same 30 px rule lines up exactly with
                                ' the snapped position; a piece off by even 1 px is ignored
                                ' instead of being checked.
                                If triangle27_1.Left + 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then

                                    ' A g edge accepts colour 3 or 4. A neighbour of any other
                                    ' colour rejects the whole drop, even though the first anchor
                                    ' matched.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        ' chiffre3g becomes row 2's first operand, paired later
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' Unlike the first-scan mismatch, this path re-enables the
                                        ' piece, because the snap had disabled it.
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


        End If
        ' Next comes a placed piece directly below: its Top must be exactly 53 px greater at the
        ' same Left, and its h edge colour must be 1 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                ' 53 px is the vertical step between stacked pieces, the same
                                ' offset mode 3 uses when it snaps a piece above another.
                                If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        ' chiffre4h feeds the third row together with chiffre1b;
                                        ' trh1 marks that row as present.
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        ' A mismatch below undoes the snap, re-enables the piece
                                        ' and stops the handler.
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        triangle27_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next


        End If

        ' Overlap check: a placed piece with suffix 1, 3 or 5 at exactly this piece's position
        ' rejects the drop. The name test excludes triangle27_1 itself, which has an odd suffix
        ' and, after a snap, is also disabled at this very spot. The check runs even when trg1 is
        ' 0, and an overlap ends the handler before modes 2 and 3 are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then

                                ' Puts the piece back, enabled and unplaced, at triangle27_2's
                                ' position.
                                triangle27_1.Enabled = True
                                triangle27_1.Top = triangle27_2.Top
                                triangle27_1.Left = triangle27_2.Left
                                triangle27_1.Enabled = True

                                Exit Sub


                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Mode 1 succeeded without rejection, so a new calculseul form is opened and filled. Each
        ' successful drop creates a separate form instance.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is enabled and valide is set to "1" only in the three success branches.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Row
            ' 1 pairs the anchor's d digit (chiffre2d) with this piece's g digit (chiffre1g), the
            ' two digits on the touching edges.
            If operation = 1 Then

                ' Addition keeps the anchor's digit first.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger digit first, so with chiffre2d at 3 and chiffre1g at
                ' 5 the row reads 5 - 3. When the two digits are equal, the else branch puts
                ' chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Multiplication picks the order at random. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, each about half the time.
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


            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"


            End If


            ' Row 2 exists only if a right-hand neighbour was found. Its g digit chiffre3g pairs
            ' with this piece's d digit chiffre1d, ordered by the same rules as row 1.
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

                    ' Randomize reseeds from the system timer before each draw, so every
                    ' multiplication row gets its own random order.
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
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same ordering
            ' rules.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' A missing row shows "/" and its result box is disabled, so no result can be typed
            ' for a row without a neighbour.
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
            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' drop formed a single pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x",
            ' while m3/m4 and m5/m6 get it only for rows that exist. With nombrechiffre at 3, the
            ' text is "3 x".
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


        'SUITE






        If trg1 = 0 Then

            ' Mode 2 lets the piece sit immediately to the left of a placed piece. The snap spot
            ' is 30 px left of ctrl, with the same 10 px tolerance on both axes and the same
            ' socle1 height limit.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This piece's d edge touches the anchor's g edge, so the g colour
                                ' key is built, and the colour must be 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle27_1.Top - ctrl.Top <= 10 And triangle27_1.Top - ctrl.Top >= (-10) And triangle27_1.Left - (ctrl.Left - 30) <= 10 And triangle27_1.Left - (ctrl.Left - 30) >= (-10) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes row 1's first operand, paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle27_1.Top = ctrl.Top
                                        triangle27_1.Left = ctrl.Left - 30
                                        triangle27_1.Enabled = False


                                        ' gauche is set to 1 only in this left-of-anchor branch of
                                        ' the handler.
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        ' As in mode 1, an anchor with the wrong colour aborts the
                                        ' drop at once, even if another anchor later in the scan
                                        ' would have fit.
                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2 mirrors mode 1, so the extra side neighbour must sit exactly 30 px further
            ' left. Its d edge colour must be 2 or 4, and its digit goes to chiffre3d and marks
            ' row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()


                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next


            End If
            ' Uses the same below-neighbour rule as mode 1, writing chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle27_1.Top + 53 = ctrl3.Top And triangle27_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' Repeats the overlap rejection, now at the position mode 2 may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then

                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Builds the form as in mode 1 but with the operands mirrored: row 1 pairs chiffre2g
            ' with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger digit goes first, as in mode 1, so a subtraction never shows a
                    ' negative difference.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 2 puts the left neighbour's d digit against this piece's g digit.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row 3 uses chiffre4h and chiffre1b exactly as mode 1 does.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Unfilled rows get the same "/" placeholders and disabled result boxes as in mode
                ' 1, keyed on the mode 2 flags.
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

        'SUITE












        If trg1 = 0 And trg2 = 0 Then

            ' Mode 3 lets the piece sit directly above a placed piece, 53 px higher at the same
            ' Left. With ctrl.Top at 300, a drop at Top 250 gives 250 - 300 + 53 = 3, inside the
            ' 10 px window, and the piece snaps to Top 247.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's h edge is the one touched, so its colour must be 1
                                ' or 4. Its digit goes to chiffre2h and is later paired with
                                ' chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                If triangle27_1.Top - ctrl.Top + 53 <= 10 And triangle27_1.Top - ctrl.Top + 53 >= (-10) And triangle27_1.Left - ctrl.Left <= 10 And triangle27_1.Left - ctrl.Left >= (-10) Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh

                                        ' Top is set 53 px above the anchor, the inverse of the
                                        ' below-neighbour test in modes 1 and 2.
                                        triangle27_1.Top = ctrl.Top - 53
                                        triangle27_1.Left = ctrl.Left
                                        triangle27_1.Enabled = False


                                        trg3 = 1

                                    Else

                                        triangle27_1.Top = triangle27_2.Top
                                        triangle27_1.Left = triangle27_2.Left
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above, neighbours are sought on both sides, starting 30 px to the
            ' left with a d edge of colour 2 or 4, stored in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()


                                    If triangle27_1.Left - 30 = ctrl2.Left And triangle27_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next


            End If

            ' Then comes a piece 30 px to the right with a g edge of colour 3 or 4. A match stores
            ' chiffre3g and sets the same trd3 flag as a left neighbour.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle27_1.Left + 30 = ctrl3.Left And triangle27_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            ' Reverting re-enables the piece, because the mode 3
                                            ' snap had disabled it.
                                            triangle27_1.Top = triangle27_2.Top
                                            triangle27_1.Left = triangle27_2.Left
                                            triangle27_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' Runs the overlap rejection at the mode 3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_1.Top = ctrl4.Top And triangle27_1.Left = ctrl4.Left And ctrl4.Name <> "triangle27_1" Then

                                    triangle27_1.Enabled = True
                                    triangle27_1.Top = triangle27_2.Top
                                    triangle27_1.Left = triangle27_2.Left
                                    triangle27_1.Enabled = True

                                    Exit Sub


                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Row 1 pairs the anchor's chiffre2h with this piece's chiffre1b. Rows 2 and 3 follow
            ' the mode 2 pairing and the shared placeholder rules.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger digit goes first, so with chiffre2h at 2 and chiffre1b at 7 the
                    ' row reads 7 - 2.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 2 reads chiffre3d and chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Placeholder handling here is keyed on the mode 3 flags.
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
                ' The prefix rules are the same as in the other modes, keyed on trd3 and trh3.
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


        'SUITE

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The placed-piece counter goes up by one for each successful snap, whichever mode
            ' produced it. Rejected drops exit earlier and never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' With no anchor in any mode, the piece goes back to triangle27_2's position. Enabled is
        ' not touched, because no mode disabled the piece on this drop.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_1.Top = triangle27_2.Top
            triangle27_1.Left = triangle27_2.Left
        End If
    End Sub
End Class
