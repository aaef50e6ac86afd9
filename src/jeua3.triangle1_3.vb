' Handles a mouse release on the triangle1_3 tile in Panel1: button 2 swaps it for triangle1_4,
' while other releases try to lock it against tiles already placed. Up to three placement attempts
' are tried in order: to the right of a placed tile, to its left, then above it. Each attempt
' snaps the tile when it lies within 10 pixels of the expected spot, then checks further
' neighbours at exact offsets of 30 pixels sideways or 53 pixels down. Each neighbour is checked
' the same way: a key is built from its name, couleur_triangle is called, couleur is tested, and
' on a match chiffrage supplies the neighbour's number. A mismatch sends the tile back to
' triangle1_2's position and ends the handler; otherwise a new calculseul form gets one operation
' row per matching neighbour according to operation, and compteurtriangle is incremented.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after each mouse release on triangle1_3. The tr flags are cleared on every call, but
    ''' chiffre2d, chiffre3g and the other neighbour numbers keep their last values, so only the
    ''' flags decide which of them are used.
    ''' </summary>
    Private Sub triangle1_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_3.MouseUpEvent
        ' Button 2 hides this tile and brings triangle1_4 to the front. The checks below do not run.
        If e.button = 2 Then
            triangle1_3.Visible = False
            triangle1_4.Visible = True
            ' BringToFront puts triangle1_4 at the top of Panel1's z-order, so it is drawn above
            ' any tile overlapping it.
            triangle1_4.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for button 1. Any button value other than 1 or 2 still runs
        ' the placement logic below and leaves _mouseDown untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for attempts 1, 2 and 3, whether an anchor was found (trg) and
        ' whether further neighbours matched (trd, trh). They must start at 0 because the form
        ' rows, the slash filling and the final counter step are all chosen from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this tile. chiffre1g is paired with a neighbour's d
        ' number, chiffre1d with a neighbour's g number, and chiffre1b with a neighbour's h number
        ' when the rows are built.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 6
        ' It is declared here but only created when attempt 1 finds an anchor and no later check
        ' sends the tile back.
        Dim calculseul1 As calculseul

        ' Attempt 1 scans every name triangle{a}_{b}, with a from 1 to 61 and b in 2, 4, 6: 183
        ' candidate names. Because only even suffixes are used, triangle1_3 itself can never be
        ' its own anchor.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each candidate name costs a full pass over Panel1.Controls. A name with no
                ' matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed when it is disabled. The Top test also requires
                        ' it to sit above socle1's top minus one tile height, so tiles at or below
                        ' that line cannot be an anchor in any attempt.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter triangle prefix, so for
                            ' triangle12_4 the key becomes coul12_4d. couleur1 is set before
                            ' couleur_triangle() and couleur is tested right after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Both offsets must lie within -10 to 10: the vertical offset, and the
                            ' horizontal offset from a point 30 pixels right of the candidate.
                            ' Example: with the candidate at Top 100, Left 200 and the tile
                            ' dropped at Top 106, Left 225, the offsets are 6 and -5, so it
                            ' matches and snaps to Top 100, Left 230.
                            If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left + 30) <= 10 And triangle1_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only couleur 1 or 4 is accepted. Value 4 is
                                ' accepted by every colour check in this handler.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set before chiffrage() and chiffred is read right
                                    ' after. That value becomes the anchor's number for row 1 of
                                    ' the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The tile is moved exactly onto its slot and disabled. Being
                                    ' disabled is how the scans in this handler recognise a placed
                                    ' tile.
                                    triangle1_3.Top = ctrl.Top
                                    triangle1_3.Left = ctrl.Left + 30
                                    triangle1_3.Enabled = False
                                    ' trg1 = 1 unlocks the two neighbour scans and the form for
                                    ' attempt 1, and it also skips attempts 2 and 3 below.
                                    trg1 = 1


                                Else

                                    ' A colour mismatch returns the tile to triangle1_2's position
                                    ' and ends the handler before any form opens or the counter
                                    ' changes.
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    Exit Sub


                                End If

                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' This is the second step of attempt 1. With the tile snapped, it looks for a placed tile
        ' exactly 30 pixels to its right at the same Top; there is no tolerance and no socle1
        ' height limit here.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Only disabled tiles count as neighbours; an enabled tile at that
                            ' spot is ignored.
                            If ctrl2.Enabled = False Then
                                ' The g key of this right-hand neighbour is used, and its number
                                ' is later paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle1_3.Left + 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffreg is read right after chiffrage() and kept in
                                        ' chiffre3g for row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' This undoes the snap: the tile goes back to
                                        ' triangle1_2's position and is enabled again. No form
                                        ' opens and the counter stays the same even though trg1 is
                                        ' already 1.
                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third step of attempt 1: look for a placed tile exactly 53 pixels below at
        ' the same Left, whose h key must give couleur 2 or 4.
        If trg1 = 1 Then


            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Exact equality is required here. A tile 52 or 54 pixels below
                                ' does not count, so the neighbour must itself sit exactly on its
                                ' slot.
                                If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()

                                        ' chiffre4h is filled for row 3. Attempt 2 uses the same
                                        ' variable for its third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not attempt 1 found an anchor. Odd suffixes 1, 3 and
        ' 5 are scanned, so triangle1_3 appears among them and is excluded by name; any other
        ' disabled tile at exactly the same Top and Left sends this tile back.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact Top and Left equality is used, so this catches a drop onto a
                            ' slot that a placed tile already occupies.
                            If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                triangle1_3.Enabled = True
                                triangle1_3.Top = triangle1_2.Top
                                triangle1_3.Left = triangle1_2.Left
                                triangle1_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown on each successful drop, then filled. Earlier
        ' forms are not closed here.
        If trg1 = 1 Then

            calculseul1 = New calculseul
            calculseul1.Show()

            ' Row 1 pairs the anchor's number chiffre2d with chiffre1g. operation picks the sign:
            ' 1 keeps this order, 2 and 4 put the larger value first, and 3 picks a random order;
            ' any other value leaves row 1 without numbers or sign.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The larger value goes first so the difference is zero or above. With
                    ' chiffre2d = 2 and chiffre1g = 3 the row reads 3 - 2; equal values take the
                    ' Else branch, which shows the same pair.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) gives 1
                        ' or 2 because Rnd returns a value from 0 up to but not including 1. The
                        ' draw only swaps which operand is shown first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"

                    Else
                        If operation = 4 Then
                            ' Division uses the same ordering as subtraction, larger value first,
                            ' so 3 and 6 are shown as 6 : 3.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 appears only if the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' This is a separate random draw, so rows 1 and 2 can end up in
                            ' different operand orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If

            ' Row 3 appears only if the tile below matched. It pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4h
                                calculseul1.chiffre6.Text = chiffre1b
                            Else
                                calculseul1.chiffre5.Text = chiffre1b
                                calculseul1.chiffre6.Text = chiffre4h
                            End If
                            calculseul1.signe3.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculseul1.chiffre5.Text = chiffre4h
                                    calculseul1.chiffre6.Text = chiffre1b
                                Else
                                    calculseul1.chiffre5.Text = chiffre1b
                                    calculseul1.chiffre6.Text = chiffre4h
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If

            ' A row with no matching neighbour has its two number fields and its result shown as a
            ' slash, and its result control is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When only row 1 is present, the total is also blanked with a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the Text of m1 and m2 becomes nombrechiffre followed by "
            ' x"; m3, m4 and m5, m6 are set only when row 2 or row 3 is present. For example,
            ' nombrechiffre 2 gives "2 x".
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Attempt 2 runs only if attempt 1 found no anchor. It looks for a placed tile that
        ' triangle1_3 was dropped just to the left of.
        If trg1 = 0 Then
            Dim calculseul2 As calculseul
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g key is used here, needing couleur 3 or 4, and its
                                ' number goes into chiffre2g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The tolerance window is centred 30 pixels left of the candidate.
                                ' Example: a candidate at Left 230 and a tile dropped at Left 196
                                ' give 196 - 200 = -4, a match, and the tile snaps to Left 200.
                                If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left - 30) <= 10 And triangle1_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle1_3.Top = ctrl.Top
                                        triangle1_3.Left = ctrl.Left - 30
                                        triangle1_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' With the tile left of its anchor, the side neighbour is looked for exactly 30 pixels
            ' further left. It is checked with its d key and couleur 1 or 4, and its number goes
            ' into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            ' This is the same rollback as in attempt 1: trg2
                                            ' stays 1, but the handler ends before the form or the
                                            ' counter.
                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked exactly as in attempt 1: 53 pixels down, h key,
            ' couleur 2 or 4.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated, either for the slot chosen by attempt 2 or for the
            ' dropped position if no anchor matched.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows mirror attempt 1 with the sides swapped. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre2g = 7 and chiffre1d = 5 the row reads 7 - 5; with chiffre2g
                        ' = 4 it reads 5 - 4.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' As in attempt 1, the draw of 1 or 2 only decides which operand comes
                            ' first in the multiplication.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 of this form is filled only when the neighbour 30 pixels to the left
                ' matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If

                ' Row 3 is filled only when the tile 53 pixels below matched.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul2.chiffre5.Text = chiffre4h
                                calculseul2.chiffre6.Text = chiffre1b
                            Else
                                calculseul2.chiffre5.Text = chiffre1b
                                calculseul2.chiffre6.Text = chiffre4h
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4h
                                    calculseul2.chiffre6.Text = chiffre1b
                                Else
                                    calculseul2.chiffre5.Text = chiffre1b
                                    calculseul2.chiffre6.Text = chiffre4h
                                End If
                                calculseul2.signe3.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul2.chiffre5.Text = chiffre4h
                                        calculseul2.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1b
                                        calculseul2.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If



                ' Rows without a neighbour are blanked and disabled as in attempt 1, driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The m Text values follow the same rule as attempt 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Attempt 3 runs only if neither side placement found an anchor. It looks for a placed
        ' tile that triangle1_3 was dropped just above.
        If trg1 = 0 And trg2 = 0 Then
            Dim calculseul3 As calculseul
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h key is used here, needing couleur 2 or 4, and its
                                ' number goes into chiffre2h for row 1.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' triangle1_3.Top + 53 must be within 10 of the candidate's Top,
                                ' and the Lefts within 10 of each other. Example: with the
                                ' candidate at Top 300 and the tile dropped at Top 250, 250 - 300
                                ' + 53 = 3 matches, and the tile snaps to Top 247.
                                If triangle1_3.Top - ctrl.Top + 53 <= 10 And triangle1_3.Top - ctrl.Top + 53 >= -10 And triangle1_3.Left - ctrl.Left <= 10 And triangle1_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle1_3.Top = ctrl.Top - 53
                                        triangle1_3.Left = ctrl.Left
                                        triangle1_3.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle1_3.Top = triangle1_2.Top
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The side neighbours of the placed tile are checked next, starting with one exactly
            ' 30 pixels to the left, whose d key must give couleur 1 or 4.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes a tile exactly 30 pixels to the right at the same Top, whose g key must
            ' give couleur 3 or 4.
            If trg3 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle1_3.Left + 30 = ctrl3.Left And triangle1_3.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle1_3.Top = triangle1_2.Top
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is run once more, for attempt 3's slot or the dropped position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this form pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d with
            ' chiffre1g when trd3 is 1.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()

                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre2h and chiffre1b both 6, the Else branch runs and chiffre1b
                        ' is shown first; the pair shown is the same either way.
                        If chiffre2h > chiffre1b Then
                            calculseul3.chiffre1.Text = chiffre2h
                            calculseul3.chiffre2.Text = chiffre1b
                        Else
                            calculseul3.chiffre1.Text = chiffre1b
                            calculseul3.chiffre2.Text = chiffre2h
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2h
                                calculseul3.chiffre2.Text = chiffre1b
                            Else
                                calculseul3.chiffre1.Text = chiffre1b
                                calculseul3.chiffre2.Text = chiffre2h
                            End If
                            calculseul3.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculseul3.chiffre1.Text = chiffre2h
                                    calculseul3.chiffre2.Text = chiffre1b
                                Else
                                    calculseul3.chiffre1.Text = chiffre1b
                                    calculseul3.chiffre2.Text = chiffre2h
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 uses the same sign and ordering rules as in the other attempts, applied to
                ' chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul3.chiffre5.Text = chiffre4h
                                calculseul3.chiffre6.Text = chiffre1b
                            Else
                                calculseul3.chiffre5.Text = chiffre1b
                                calculseul3.chiffre6.Text = chiffre4h
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4h
                                    calculseul3.chiffre6.Text = chiffre1b
                                Else
                                    calculseul3.chiffre5.Text = chiffre1b
                                    calculseul3.chiffre6.Text = chiffre4h
                                End If
                                calculseul3.signe3.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul3.chiffre5.Text = chiffre4h
                                        calculseul3.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1b
                                        calculseul3.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Rows without a neighbour are blanked and disabled, and so is the total when
                ' neither trd3 nor trh3 is 1.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' The m Text values follow the same rule as the other attempts, keyed on trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' No attempt found an anchor, so the tile returns to triangle1_2's position. Its Enabled
        ' state is unchanged because it was never disabled in this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_3.Top = triangle1_2.Top
            triangle1_3.Left = triangle1_2.Left
        End If

        ' This is reached only when no check sent the tile back, so compteurtriangle grows by one
        ' per successful placement and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
