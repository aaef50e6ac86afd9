' Handles the mouse release on the triangle2_5 control in Panel1: a right click swaps it for
' triangle2_6, and any other release tries to snap it against a placed piece, checks its other
' sides against touching pieces, and then opens a calculseul form with one arithmetic row per
' matched side. Three placements are tried in a fixed order: 30 px to the right of a placed piece,
' then 30 px to its left, then 53 px above it, and each later try runs only when the earlier ones
' set no flag. Every side test sets couleur1 or chiffre, calls couleur_triangle or chiffrage, and
' then reads couleur or chiffred, chiffreg or chiffreh, so those shared fields must be set just
' before each call. A rejected colour or an overlap puts the piece back at triangle2_2's
' coordinates and leaves before any form opens. Each accepted snap increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-click swap, each path ends in one of two states: the piece snapped to
    ''' an anchor and disabled, or the piece moved back to triangle2_2's coordinates.
    ''' </summary>
    Private Sub triangle2_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_5.MouseUpEvent


        ' A right click only swaps the visible control: triangle2_5 is hidden, triangle2_6 is
        ' shown and brought to the front, and nothing is snapped, checked or counted.
        If e.button = vbRightButton Then
            triangle2_5.Visible = False
            triangle2_6.Visible = True
            triangle2_6.BringToFront()
            Return
        End If

        ' Only the left button clears _mouseDown. The placement checks below run for every button
        ' except a right click.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on each release. The trg flags record which of the three
        ' placements snapped, and the trd and trh flags record whether a second or third side
        ' matched. Every block further down reads these flags, so a 1 left over from an earlier
        ' drop would open a form or fill rows that were never matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values paired with neighbours in the form. chiffre1g (2) is paired
        ' with a piece on the g side, chiffre1d (5) with a piece on the d side, and chiffre1b (8)
        ' with the piece found 53 px below.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 8
        ' First placement puts triangle2_5 30 px to the right of a placed piece. The loops build
        ' every name from triangle1_2 to triangle61_6 with an even second index, 183 names, and
        ' compare each one against every control in Panel1. The scan does not stop at a hit, so a
        ' later match can snap the piece again from its new position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b & ""
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, because that is how a snapped
                        ' piece is marked. The anchor's Top must also be more than one triangle1_1
                        ' height above socle1.Top. The neighbour scans further down do not apply
                        ' this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". No suffix built here is
                            ' longer than 12 characters, so the whole suffix is kept. couleur is
                            ' read right after couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px on each axis around the point 30 px right
                            ' of the anchor. Example: an anchor at Left 100, Top 200 and a release
                            ' at Left 137, Top 205 give 137 − 130 = 7 and 205 − 200 = 5. Both are
                            ' inside the window, so the piece snaps to Left 130, Top 200.
                            If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left + 30) <= 10 And triangle2_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side accepts colours 2 and 4. Colour 4 is
                                ' accepted by every side test in this handler. Any other colour
                                ' sends the piece back without opening a form.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from chiffre. The chiffred it leaves is
                                    ' copied into chiffre2d, the first operand of row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle2_5.Top = ctrl.Top
                                    triangle2_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle2_5 as placed, the same test the
                                    ' scans use to recognise anchors and neighbours. For the same
                                    ' reason, the overlap scan further down must leave triangle2_5
                                    ' itself out.
                                    triangle2_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece goes back to triangle2_2's
                                    ' coordinates and the handler ends, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side, checked only after a right-side snap. A placed piece exactly 30 px further
        ' right at the same Top must have colour 1 or 4 on its g side. Exact equality works here
        ' because the snap has already aligned triangle2_5 to the grid of placed pieces.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d & ""
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle2_5.Left + 30) = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row two, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A clash on the second side undoes the snap. The position
                                        ' is reset and Enabled is set back to True; otherwise the
                                        ' piece would stay marked as placed at triangle2_2's
                                        ' coordinates.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True
                                        Return
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed piece exactly 53 px lower at the same Left must have colour 3 or 4
        ' on its h side. Its value goes to chiffre4h for row three, against chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g & ""
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle2_5.Top + 53) = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not anything snapped. If a disabled control with an odd
        ' second index (triangle1_1 to triangle61_5) sits at exactly the same Top and Left, the
        ' piece is sent back and re-enabled. triangle2_5 itself fits this name pattern and is
        ' disabled after a snap, so without the name exclusion every snapped drop would be
        ' rejected here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i & ""
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_5" Then
                                triangle2_5.Enabled = True
                                triangle2_5.Top = triangle2_2.Top
                                triangle2_5.Left = triangle2_2.Left
                                triangle2_5.Enabled = True
                                Return
                            End If


                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' Builds the exercise for a right-side snap. Show opens the calculseul form
            ' modelessly, so the handler keeps running and writes the operands and signs into the
            ' form that is already open.
            Dim c1 As New calculseul
            c1.Show()
            ' Row one pairs the anchor's value chiffre2d with chiffre1g. operation 1 keeps this
            ' order and shows "+". Operations 2 and 4 put the larger value first for "-" and ":".
            ' Operation 3 picks a random order for "x".
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 2 show 3 − 2, while chiffre2d = 1 shows 2
                ' − 1. On a tie the Else branch puts chiffre1g first, which gives the same text.
                If chiffre2d > chiffre1g Then

                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g

                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3), and
                ' Int yields 1 or 2 with equal chance. A result of 1 keeps chiffre2d first; 2
                ' swaps the operands.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If

                c1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then

                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g

                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"

            End If


            ' Row two is filled only when the second side matched. It uses chiffre3g against
            ' chiffre1d, with the same ordering rule for each operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d


                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g

                    End If
                    c1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' The random order for row two is drawn separately from row one's, so the two
                    ' rows can come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d


                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g

                    End If

                    c1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d


                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g

                    End If
                    c1.signe2.Text = ":"

                End If
            End If

            ' Row three likewise needs trh1 and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4h
                    c1.chiffre6.Text = chiffre1b
                    c1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b


                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h

                    End If
                    c1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If

                    c1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b


                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = ":"

                End If
            End If

            ' A row whose side did not match gets "/" in both operand boxes and in its result box,
            ' and the result box is disabled.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when row one is the only row. One extra
            ' row is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand box of a shown row gets nombrechiffre
            ' followed by " x" in its m label. m1 and m2 are always set; m3 to m6 are set only for
            ' matched rows.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"


                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"

                End If
            End If


        End If


        ' Second placement, tried only when no right-side snap happened: triangle2_5 goes 30 px to
        ' the left of a placed piece. The same anchor filter applies, but now the anchor's g side
        ' must have colour 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b & ""
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is centred on Left − 30. Example: an anchor at Left
                                ' 160, Top 200 and a release at Left 124, Top 196 give 124 − 130 =
                                ' −6 and 196 − 200 = −4. Both are within ±10, so the piece snaps
                                ' to Left 130, Top 200.
                                If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left - 30) <= 10 And triangle2_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is row one's first operand for this placement
                                        ' and is paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle2_5.Top = ctrl.Top
                                        triangle2_5.Left = ctrl.Left - 30
                                        triangle2_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement; nothing else in
                                        ' this handler reads or clears it.
                                        gauche = 1


                                    Else
                                        ' As with the first placement, a wrong anchor colour
                                        ' returns the piece without opening a form or counting it.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Return
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side for a left-side snap: the placed piece exactly 30 px further left must
            ' have colour 2 or 4 on its d side. Its value goes to chiffre3d for row two, against
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d & ""
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle2_5.Left - 30) = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A clash here undoes the snap: the position is reset
                                            ' and Enabled is restored before the handler ends.
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Return
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side, the same as for the first placement: a placed piece 53 px below with
            ' colour 3 or 4 on its h side, whose value goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g & ""
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle2_5.Top + 53) = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as before, now for the left-side position. It also runs when trg2
            ' stayed 0, so an unsnapped drop exactly on a placed odd-indexed piece is also sent
            ' back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i & ""
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_5" Then
                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for a left-side snap. Row one is chiffre2g against chiffre1d, row two is
            ' chiffre3d against chiffre1g, and row three is chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim c2 As New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first. Example: chiffre2g = 3 with
                    ' chiffre1d = 5 shows 5 − 3.
                    If chiffre2g > chiffre1d Then

                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d

                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g

                    End If
                    c2.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Coin flip as in the first form: 1 keeps the anchor's value chiffre2g first,
                    ' and 2 puts chiffre1d first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If

                    c2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Division keeps the same larger-first rule as subtraction.
                    If chiffre2g > chiffre1d Then

                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d


                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row two compares chiffre3d with chiffre1g to decide which one is written
                        ' first.
                        If chiffre3d > chiffre1g Then

                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g

                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d

                        End If
                        c2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        ' An independent random order is drawn for row two.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If

                        c2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' Row two's division uses the larger-first rule.
                        If chiffre3d > chiffre1g Then

                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4h
                        c2.chiffre6.Text = chiffre1b
                        c2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row three compares the value below, chiffre4h, with chiffre1b for
                        ' subtraction.
                        If chiffre4h > chiffre1b Then

                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b

                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h

                        End If
                        c2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        ' An independent random order is drawn for row three's multiplication.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If

                        c2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        ' Row three's division uses the larger-first rule.
                        If chiffre4h > chiffre1b Then

                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b

                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows are blanked with "/" and their result boxes disabled, as in the
                ' first form.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If

                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the first form: m1 and m2 always, and
                ' the others only for matched rows.
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Third placement, only when neither side snap happened: triangle2_5 goes 53 px above a
        ' placed piece. The anchor's h side must have colour 3 or 4, and its value becomes
        ' chiffre2h for row one, against chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b & ""
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test is piece.Top − anchor.Top + 53 within ±10, meaning the
                                ' piece's Top is near anchor.Top − 53, and Left is within ±10 of
                                ' the anchor's Left. Example: an anchor at Top 300, Left 120 and a
                                ' release at Top 250, Left 125 give 3 and 5, so the piece snaps to
                                ' Top 247, Left 120.
                                If triangle2_5.Top - ctrl.Top + 53 <= 10 And triangle2_5.Top - ctrl.Top + 53 >= -10 And triangle2_5.Left - ctrl.Left <= 10 And triangle2_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle2_5.Top = ctrl.Top - 53
                                        triangle2_5.Left = ctrl.Left
                                        triangle2_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A wrong colour on the anchor's h side returns the piece
                                        ' without a form.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour of the raised piece: a placed piece exactly 30 px to the left with
            ' colour 2 or 4 on its d side, whose value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d & ""
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle2_5.Left - 30) = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            ' A clash with the left neighbour undoes the raised
                                            ' snap and re-enables the piece before returning.
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour of the raised piece: a placed piece exactly 30 px to the right with
            ' colour 1 or 4 on its g side. A match sets trd3, the same flag the left-neighbour
            ' check sets.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g & ""
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle2_5.Left + 30) = ctrl3.Left And triangle2_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A clash with the right neighbour also undoes the
                                            ' snap and re-enables the piece.
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the raised position, with the same name exclusion for triangle2_5.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i & ""
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_5" Then

                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True
                                    Return
                                End If


                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the raised placement. Row one is chiffre2h against chiffre1b, row two is
            ' chiffre3d against chiffre1g, and row three depends on trh3.
            If trg3 = 1 Then
                Dim c3 As New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2h
                    c3.chiffre2.Text = chiffre1b
                    c3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction puts the larger of chiffre2h and chiffre1b first.
                    If chiffre2h > chiffre1b Then

                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b

                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h

                    End If
                    c3.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Random order for row one's multiplication, as in the other forms.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If

                    c3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Division uses the larger-first rule.
                    If chiffre2h > chiffre1b Then

                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b


                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row two's subtraction compares chiffre3d with chiffre1g.
                        If chiffre3d > chiffre1g Then

                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g

                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d

                        End If
                        c3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        ' An independent random order is drawn for row two.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' Row two's division uses the larger-first rule.
                        If chiffre3d > chiffre1g Then

                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4h
                        c3.chiffre6.Text = chiffre1b
                        c3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Row three's subtraction compares chiffre4h with chiffre1b.
                        If chiffre4h > chiffre1b Then

                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b

                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h

                        End If
                        c3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        ' An independent random order is drawn for row three.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If

                        c3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        ' Row three's division uses the larger-first rule.
                        If chiffre4h > chiffre1b Then

                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = ":"

                    End If
                End If

                ' Rows whose flag is 0 are blanked and their result boxes disabled.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If

                ' The total is disabled only when neither extra row is present.
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement snapped, so the piece returns to triangle2_2's coordinates. Rejected
        ' colours and overlaps have already returned earlier, so this case covers drops that fell
        ' outside every snap window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_5.Top = triangle2_2.Top
            triangle2_5.Left = triangle2_2.Left
        End If

        ' Each accepted snap increments compteurtriangle once and shows the new value in compteur.
        ' Rejected drops left the handler before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
