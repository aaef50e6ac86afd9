' Snaps the draggable picture triangle34_1 onto the tiles in Panel1 when a mouse button is
' released, and turns each matched edge into an arithmetic exercise. The drop is tried against
' placed tiles in a fixed order: first as the tile 30 pixels right of an anchor, then 30 pixels
' left of one, then 53 pixels above one. Once the picture snaps, the handler also checks the other
' neighbours at exact offsets of 30 and 53 pixels. Colour codes and edge values come from writing
' a name into couleur1 or chiffre, calling couleur_triangle or chiffrage, and reading couleur,
' chiffred, chiffreg or chiffreh back from form-level fields. A colour mismatch, or landing
' exactly on a placed odd-numbered tile, returns the picture to triangle34_2's position and ends
' the handler; a successful snap opens a calculseul form with one row per matched edge and raises
' the placed-tile counter.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle34_1; e.button carries the released button, and
    ''' only the values 1 and 2 are tested. Nearly all state it reads and writes (couleur, the
    ''' chiffre fields, the tr flags, operation, compteurtriangle) is shared with the rest of the
    ''' form, so the order of the calls inside it matters.
    ''' </summary>
    Private Sub triangle34_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_1.MouseUpEvent
        ' Button 2 swaps in the other orientation of this tile. The handler leaves here, so the
        ' placement checks below do not run for triangle34_1 after a right release.
        If e.button = 2 Then
            ' pivoter le triangle
            triangle34_1.Visible = False
            ' Only the visibility of the two pictures changes here; triangle34_1 keeps its
            ' position, which the placement code later reuses as the point to send rejected drops
            ' back to triangle34_2's spot.
            triangle34_2.Visible = True
            ' BringToFront draws the swapped picture above the other controls of the panel, so it
            ' is not hidden under a tile it overlaps.
            triangle34_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag; a release of any button other than 1 or 2
        ' still runs the placement checks below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are form-level and keep their values between releases, so they are
        ' cleared first. trg1, trg2 and trg3 record which of the three anchor searches snapped the
        ' tile; the trd and trh flags record a second and third matching neighbour within that
        ' search.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this tile. chiffre1g is paired with the 'd' value of a tile 30
        ' pixels to its left, chiffre1d with the 'g' value of a tile 30 pixels to its right, and
        ' chiffre1b with the 'h' value of a tile 53 pixels below. With operation 1 and a left
        ' anchor whose value is 5, the first row reads 5 + 8.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 2
        ' Walks the 183 names triangle1_2 to triangle61_6, suffixes 2, 4 and 6 only; for each name
        ' every control of Panel1 is compared, so a name with no matching control finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' The name is rebuilt each pass and also kept in the form-level triangle field,
                ' from which the colour and value names are derived.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed tile, the same marker this handler
                        ' sets when it snaps triangle34_1. Controls whose Top is not at least one
                        ' tile height above socle1's Top are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and, with
                            ' a length of 12, keeps the rest of the name: triangle12_4 gives
                            ' coul12_4d.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' before it; the call is made for every placed anchor, whether or not
                            ' the drop is near it.
                            Call couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor. Anchor at Left 200, Top 100 and a drop at Left
                            ' 236, Top 95 give differences of 6 and -5, both inside, so the tile
                            ' snaps to Left 230, Top 100.
                            If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left + 30) <= 10 And triangle34_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's 'd' side only colour codes 1 and 4 are accepted.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same name through chiffre, and
                                    ' chiffred is read straight after it into chiffre2d, which
                                    ' keeps the value for the result form built further down.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour and
                                    ' overlap checks below compare positions with = and no
                                    ' tolerance.
                                    triangle34_1.Top = ctrl.Top
                                    triangle34_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle34_1 as placed, the same state the
                                    ' scans test on other tiles; this is why the overlap scan has
                                    ' to exclude its own name.
                                    triangle34_1.Enabled = False
                                    ' trg1 selects this placement; the neighbour checks, the
                                    ' result form and the counter below all branch on it.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the picture goes back to wherever triangle34_2
                                    ' is and the handler stops, so no form opens and the counter
                                    ' does not change.
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left

                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second-neighbour search, run only when the tile snapped to the right of an anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    ' Same name list as the anchor scan; here the suffix of the neighbour gives
                    ' its 'g' colour and value names.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, neighbours are not limited by socle1's
                            ' position.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Exact match that relies on the snap: a placed tile 30 pixels to
                                ' the right at the same Top.
                                If triangle34_1.Left + 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                    ' On the 'g' side codes 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g holds the neighbour's value for the second row
                                        ' of the result form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after a snap undoes it: the picture returns
                                        ' to triangle34_2's spot and is enabled again, since it
                                        ' was disabled when it snapped.
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Third-neighbour search: a placed tile exactly 53 pixels below at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then
                                    ' On the 'h' side codes 2 and 4 are accepted; the value goes
                                    ' to chiffre4h for the third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-suffix names triangle1_1 to triangle61_5. It runs even when
        ' no anchor matched, and a placed one at exactly the same Top and Left sends the picture
        ' back to triangle34_2's position.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle34_1 is itself one of these names, and after a snap it is
                            ' disabled and at its own position, so its name is excluded or every
                            ' snap would be refused.
                            If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                triangle34_1.Enabled = True
                                triangle34_1.Top = triangle34_2.Top
                                triangle34_1.Left = triangle34_2.Left
                                triangle34_1.Enabled = True
                                ' Leaving here also skips the result form and the counter.
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One result form per successful placement; nothing opens when the drop found no anchor.
        If trg1 = 1 Then
            Dim resultatautomatique2 As New calculseul
            ' Show does not wait for the form to close, so the labels are filled after it appears.
            resultatautomatique2.Show()
            ' operation picks the sign used by all three rows: 1 gives +, 2 gives -, 3 gives x, 4
            ' gives :.
            If operation = 1 Then
                resultatautomatique2.chiffre1.Text = chiffre2d
                resultatautomatique2.chiffre2.Text = chiffre1g
                resultatautomatique2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first: with chiffre2d 5 and
                ' chiffre1g 8 the row reads 8 - 5.
                If chiffre2d > chiffre1g Then
                    resultatautomatique2.chiffre1.Text = chiffre2d
                    resultatautomatique2.chiffre2.Text = chiffre1g
                Else
                    resultatautomatique2.chiffre1.Text = chiffre1g
                    resultatautomatique2.chiffre2.Text = chiffre2d
                End If
                resultatautomatique2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the timer, and since Rnd is below 1, Int(2 * Rnd() + 1)
                ' is 1 or 2: Rnd 0.7 gives Int(2.4) = 2, which puts this tile's value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultatautomatique2.chiffre1.Text = chiffre2d
                    resultatautomatique2.chiffre2.Text = chiffre1g
                Else
                    resultatautomatique2.chiffre1.Text = chiffre1g
                    resultatautomatique2.chiffre2.Text = chiffre2d

                End If
                resultatautomatique2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the larger value first; equal values take the Else branch,
                ' which writes chiffre1g first.
                If chiffre2d > chiffre1g Then
                    resultatautomatique2.chiffre1.Text = chiffre2d
                    resultatautomatique2.chiffre2.Text = chiffre1g
                Else
                    resultatautomatique2.chiffre1.Text = chiffre1g
                    resultatautomatique2.chiffre2.Text = chiffre2d

                End If
                resultatautomatique2.signe1.Text = ":"
            End If
            ' Row two is filled only if the right-hand neighbour matched, pairing its chiffre3g
            ' with chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    resultatautomatique2.chiffre3.Text = chiffre3g
                    resultatautomatique2.chiffre4.Text = chiffre1d
                    resultatautomatique2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultatautomatique2.chiffre3.Text = chiffre3g
                        resultatautomatique2.chiffre4.Text = chiffre1d
                    Else
                        resultatautomatique2.chiffre3.Text = chiffre1d
                        resultatautomatique2.chiffre4.Text = chiffre3g

                    End If
                    resultatautomatique2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatautomatique2.chiffre3.Text = chiffre3g
                        resultatautomatique2.chiffre4.Text = chiffre1d
                    Else
                        resultatautomatique2.chiffre3.Text = chiffre1d
                        resultatautomatique2.chiffre4.Text = chiffre3g

                    End If
                    resultatautomatique2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultatautomatique2.chiffre3.Text = chiffre3g
                        resultatautomatique2.chiffre4.Text = chiffre1d
                    Else
                        resultatautomatique2.chiffre3.Text = chiffre1d
                        resultatautomatique2.chiffre4.Text = chiffre3g

                    End If
                    resultatautomatique2.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, with the same
            ' ordering rules per operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultatautomatique2.chiffre5.Text = chiffre4h
                    resultatautomatique2.chiffre6.Text = chiffre1b
                    resultatautomatique2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultatautomatique2.chiffre5.Text = chiffre4h
                        resultatautomatique2.chiffre6.Text = chiffre1b
                    Else
                        resultatautomatique2.chiffre5.Text = chiffre1b
                        resultatautomatique2.chiffre6.Text = chiffre4h
                    End If
                    resultatautomatique2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatautomatique2.chiffre5.Text = chiffre4h
                        resultatautomatique2.chiffre6.Text = chiffre1b
                    Else
                        resultatautomatique2.chiffre5.Text = chiffre1b
                        resultatautomatique2.chiffre6.Text = chiffre4h
                    End If

                    resultatautomatique2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultatautomatique2.chiffre5.Text = chiffre4h
                        resultatautomatique2.chiffre6.Text = chiffre1b

                    Else
                        resultatautomatique2.chiffre5.Text = chiffre1b
                        resultatautomatique2.chiffre6.Text = chiffre4h
                    End If
                    resultatautomatique2.signe3.Text = ":"

                End If

            End If
            ' An unmatched row shows / in both operands and in its answer box, and that box is
            ' disabled.
            If trd1 = 0 Then
                resultatautomatique2.chiffre3.Text = "/"
                resultatautomatique2.chiffre4.Text = "/"
                resultatautomatique2.resultat2.Text = "/"
                resultatautomatique2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultatautomatique2.chiffre5.Text = "/"
                resultatautomatique2.chiffre6.Text = "/"
                resultatautomatique2.resultat3.Text = "/"
                resultatautomatique2.resultat3.Enabled = False

            End If
            ' With only the first row in play, the total box is shown as / and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                resultatautomatique2.total.Text = "/"
                resultatautomatique2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels beside each operand of a filled row read
            ' nombrechiffre followed by " x", for example "3 x"; rows set to / get no such label.
            If chiffremultiple = 1 Then
                resultatautomatique2.m1.Text = nombrechiffre & " x"
                resultatautomatique2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultatautomatique2.m3.Text = nombrechiffre & " x"
                    resultatautomatique2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultatautomatique2.m5.Text = nombrechiffre & " x"
                    resultatautomatique2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second search, run only if the first did not snap: the tile as the neighbour 30 pixels
        ' left of an anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the anchor's 'g' colour and value are used; the edge
                                ' facing it is chiffre1d.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Same 10-pixel window, now around ctrl.Left - 30: an anchor at
                                ' Left 200 accepts a drop Left from 160 to 180 and snaps it to
                                ' 170.
                                If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left - 30) <= 10 And triangle34_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g takes the anchor's value for row one of this
                                        ' placement's form.
                                        chiffre2g = chiffreg
                                        triangle34_1.Top = ctrl.Top
                                        triangle34_1.Left = ctrl.Left - 30
                                        triangle34_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is not cleared anywhere in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Further-left neighbour: a placed tile exactly 30 pixels left of the snapped tile,
            ' whose 'd' value faces chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                        ' On the 'd' side codes 1 and 4 are accepted, as for the
                                        ' first anchor search.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Lower neighbour, checked as in the first placement; chiffre4h is the same field both
            ' placements write.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap refusal as after the first search, run whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Own name excluded for the same reason as in the first overlap
                                ' check.
                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for the left-of-anchor placement: row one pairs the anchor's chiffre2g
            ' with chiffre1d.
            If trg2 = 1 Then
                Dim resultatautomatique3 As New calculseul
                resultatautomatique3.Show()
                If operation = 1 Then
                    resultatautomatique3.chiffre1.Text = chiffre2g
                    resultatautomatique3.chiffre2.Text = chiffre1d
                    resultatautomatique3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultatautomatique3.chiffre1.Text = chiffre2g
                        resultatautomatique3.chiffre2.Text = chiffre1d
                    Else
                        resultatautomatique3.chiffre1.Text = chiffre1d
                        resultatautomatique3.chiffre2.Text = chiffre2g
                    End If
                    resultatautomatique3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatautomatique3.chiffre1.Text = chiffre2g
                        resultatautomatique3.chiffre2.Text = chiffre1d
                    Else
                        resultatautomatique3.chiffre1.Text = chiffre1d
                        resultatautomatique3.chiffre2.Text = chiffre2g
                    End If
                    resultatautomatique3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultatautomatique3.chiffre1.Text = chiffre2g
                        resultatautomatique3.chiffre2.Text = chiffre1d
                    Else
                        resultatautomatique3.chiffre1.Text = chiffre1d
                        resultatautomatique3.chiffre2.Text = chiffre2g
                    End If
                    resultatautomatique3.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultatautomatique3.chiffre3.Text = chiffre3d
                        resultatautomatique3.chiffre4.Text = chiffre1g
                        resultatautomatique3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row two pairs the left neighbour's chiffre3d with chiffre1g, larger
                        ' value first for - and :.
                        If chiffre3d > chiffre1g Then
                            resultatautomatique3.chiffre3.Text = chiffre3d
                            resultatautomatique3.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique3.chiffre3.Text = chiffre1g
                            resultatautomatique3.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatautomatique3.chiffre3.Text = chiffre3d
                            resultatautomatique3.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique3.chiffre3.Text = chiffre1g
                            resultatautomatique3.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatautomatique3.chiffre3.Text = chiffre3d
                            resultatautomatique3.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique3.chiffre3.Text = chiffre1g
                            resultatautomatique3.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique3.signe2.Text = ":"
                    End If
                End If
                ' Row three uses chiffre4h and chiffre1b exactly as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultatautomatique3.chiffre5.Text = chiffre4h
                        resultatautomatique3.chiffre6.Text = chiffre1b
                        resultatautomatique3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatautomatique3.chiffre5.Text = chiffre4h
                            resultatautomatique3.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique3.chiffre5.Text = chiffre1b
                            resultatautomatique3.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatautomatique3.chiffre5.Text = chiffre4h
                            resultatautomatique3.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique3.chiffre5.Text = chiffre1b
                            resultatautomatique3.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatautomatique3.chiffre5.Text = chiffre4h
                            resultatautomatique3.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique3.chiffre5.Text = chiffre1b
                            resultatautomatique3.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique3.signe3.Text = ":"
                    End If

                End If
                ' Rows without a match are blanked with / and their answer boxes disabled, as in
                ' the first form.
                If trd2 = 0 Then
                    resultatautomatique3.chiffre3.Text = "/"
                    resultatautomatique3.chiffre4.Text = "/"
                    resultatautomatique3.resultat2.Text = "/"
                    resultatautomatique3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultatautomatique3.chiffre5.Text = "/"
                    resultatautomatique3.chiffre6.Text = "/"
                    resultatautomatique3.resultat3.Text = "/"
                    resultatautomatique3.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultatautomatique3.total.Text = "/"
                    resultatautomatique3.total.Enabled = False
                End If
                ' Operand labels are set the same way as for the first form.
                If chiffremultiple = 1 Then
                    resultatautomatique3.m1.Text = nombrechiffre & " x"
                    resultatautomatique3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultatautomatique3.m3.Text = nombrechiffre & " x"
                        resultatautomatique3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultatautomatique3.m5.Text = nombrechiffre & " x"
                        resultatautomatique3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third search, run only if neither horizontal search snapped: the tile sitting 53 pixels
        ' above an anchor, so the anchor's 'h' value faces chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Adding 53 measures the distance from the spot 53 pixels above
                                ' the anchor: an anchor at Top 300 accepts a drop Top from 237 to
                                ' 257 and snaps it to 247, with Left within 10 of the anchor's.
                                If triangle34_1.Top - ctrl.Top + 53 <= 10 And triangle34_1.Top - ctrl.Top + 53 >= -10 And triangle34_1.Left - ctrl.Left <= 10 And triangle34_1.Left - ctrl.Left >= -10 Then
                                    ' On the 'h' side codes 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle34_1.Top = ctrl.Top - 53
                                        triangle34_1.Left = ctrl.Left
                                        triangle34_1.Enabled = False
                                        ' trg3 selects this placement for the neighbour checks,
                                        ' the result form and the counter.
                                        trg3 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Left neighbour at exactly 30 pixels; its 'd' value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Right neighbour at exactly 30 pixels; its 'g' value goes into chiffre3g, and it sets
            ' the same trd3 flag as the left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle34_1.Left + 30 = ctrl3.Left And triangle34_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Overlap refusal once more, with the tile's own name excluded.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for the above-anchor placement: row one pairs the anchor's chiffre2h
            ' with chiffre1b.
            If trg3 = 1 Then
                Dim resultatautomatique4 As New calculseul
                resultatautomatique4.Show()
                If operation = 1 Then
                    resultatautomatique4.chiffre1.Text = chiffre2h
                    resultatautomatique4.chiffre2.Text = chiffre1b
                    resultatautomatique4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultatautomatique4.chiffre1.Text = chiffre2h
                        resultatautomatique4.chiffre2.Text = chiffre1b
                    Else
                        resultatautomatique4.chiffre1.Text = chiffre1b
                        resultatautomatique4.chiffre2.Text = chiffre2h
                    End If
                    resultatautomatique4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatautomatique4.chiffre1.Text = chiffre2h
                        resultatautomatique4.chiffre2.Text = chiffre1b
                    Else
                        resultatautomatique4.chiffre1.Text = chiffre1b
                        resultatautomatique4.chiffre2.Text = chiffre2h
                    End If
                    resultatautomatique4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultatautomatique4.chiffre1.Text = chiffre2h
                        resultatautomatique4.chiffre2.Text = chiffre1b
                    Else
                        resultatautomatique4.chiffre1.Text = chiffre1b
                        resultatautomatique4.chiffre2.Text = chiffre2h
                    End If
                    resultatautomatique4.signe1.Text = ":"

                End If

                ' Row two is built from chiffre3d and chiffre1g, the values of the left neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultatautomatique4.chiffre3.Text = chiffre3d
                        resultatautomatique4.chiffre4.Text = chiffre1g
                        resultatautomatique4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatautomatique4.chiffre3.Text = chiffre3d
                            resultatautomatique4.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique4.chiffre3.Text = chiffre1g
                            resultatautomatique4.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatautomatique4.chiffre3.Text = chiffre3d
                            resultatautomatique4.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique4.chiffre3.Text = chiffre1g
                            resultatautomatique4.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatautomatique4.chiffre3.Text = chiffre3d
                            resultatautomatique4.chiffre4.Text = chiffre1g
                        Else
                            resultatautomatique4.chiffre3.Text = chiffre1g
                            resultatautomatique4.chiffre4.Text = chiffre3d
                        End If
                        resultatautomatique4.signe2.Text = ":"
                    End If
                End If
                ' trh3 is cleared at the start of the handler, and no check in this placement sets
                ' it to 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultatautomatique4.chiffre5.Text = chiffre4h
                        resultatautomatique4.chiffre6.Text = chiffre1b
                        resultatautomatique4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatautomatique4.chiffre5.Text = chiffre4h
                            resultatautomatique4.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique4.chiffre5.Text = chiffre1b
                            resultatautomatique4.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatautomatique4.chiffre5.Text = chiffre4h
                            resultatautomatique4.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique4.chiffre5.Text = chiffre1b
                            resultatautomatique4.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique4.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatautomatique4.chiffre5.Text = chiffre4h
                            resultatautomatique4.chiffre6.Text = chiffre1b
                        Else
                            resultatautomatique4.chiffre5.Text = chiffre1b
                            resultatautomatique4.chiffre6.Text = chiffre4h
                        End If
                        resultatautomatique4.signe3.Text = ":"
                    End If

                End If
                ' Rows without a match are blanked with / and their answer boxes disabled.
                If trd3 = 0 Then
                    resultatautomatique4.chiffre3.Text = "/"
                    resultatautomatique4.chiffre4.Text = "/"
                    resultatautomatique4.resultat2.Text = "/"
                    resultatautomatique4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultatautomatique4.chiffre5.Text = "/"
                    resultatautomatique4.chiffre6.Text = "/"
                    resultatautomatique4.resultat3.Text = "/"
                    resultatautomatique4.resultat3.Enabled = False

                End If
                ' Total blanked when neither further row matched.
                If trd3 = 0 And trh3 = 0 Then
                    resultatautomatique4.total.Text = "/"
                    resultatautomatique4.total.Enabled = False
                End If
                ' Operand labels are set as in the other two forms.
                If chiffremultiple = 1 Then
                    resultatautomatique4.m1.Text = nombrechiffre & " x"
                    resultatautomatique4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultatautomatique4.m3.Text = nombrechiffre & " x"
                        resultatautomatique4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultatautomatique4.m5.Text = nombrechiffre & " x"
                        resultatautomatique4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Each of the three placements counts as one tile; compteur shows the running total kept
        ' in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched: the picture returns to triangle34_2's position. It was not disabled
        ' on this path, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_1.Top = triangle34_2.Top
            triangle34_1.Left = triangle34_2.Left

        End If
    End Sub

End Class
