' Handles the release of the draggable triangle12_5 piece on Panel1. It tries to snap the piece
' next to a piece that is already placed, checks that each touching side has an accepted couleur
' value, and on success opens a calculseul window listing one to three operations built from this
' piece's operands and its neighbours' values. Three placements are tried in order: 30 pixels
' right of a neighbour, 30 pixels left of one, or 53 pixels above one, and each later placement
' runs only if the earlier ones found no anchor. The trg/trd/trh flags, the chiffre* operands, and
' the couleur and chiffre* results of the helpers couleur_triangle and chiffrage are all shared
' form fields, so couleur1 or chiffre is set before each helper call and its result is read right
' after. Any rejected contact or overlap sends the piece back to the position of triangle12_2 and
' ends the handler.
Imports System.Math


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on any button release over triangle12_5; only button 2 leaves early, so every other
    ''' button value goes through the snapping logic below.
    ''' </summary>
    Private Sub triangle12_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_5.MouseUpEvent
        ' The right button swaps to triangle12_6, and the rest of the handler does not run for
        ' triangle12_5.
        If e.button = 2 Then
            triangle12_5.Visible = False
            triangle12_6.Visible = True
            ' BringToFront raises triangle12_6 in the z-order of its container, so overlapping
            ' pieces cannot hide it.
            triangle12_6.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown ends the drag for the left button, but the snap logic below still
        ' runs for any other non-right button.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine contact flags are cleared on every release, so an earlier drop cannot leave a
        ' calculseul row enabled. trg1, trg2 and trg3 mark the anchor found by placement 1, 2 or
        ' 3, and the matching trd and trh flags mark the further contacts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands, one per side, paired in the calculseul rows with
        ' the value of the neighbour on that side: chiffre1g with chiffre2d or chiffre3d,
        ' chiffre1d with chiffre2g or chiffre3d, and chiffre1b with chiffre4h or chiffre2h.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        ' Placement 1 builds names triangle<a>_<b> with a from 1 to 61 and b equal to 2, 4 or 6,
        ' so only even-numbered pieces can act as anchors: 183 names in all.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each name is matched by scanning every Panel1 control. A match does not stop the
                ' scan, so all 183 names are checked unless a rejection exits the handler.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, the same mark this handler gives
                        ' triangle12_5 when it snaps. The Top test accepts only anchors lying more
                        ' than the height of triangle1_1 above the top of socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives coul7_4d. couleur1 must hold this name before
                            ' couleur_triangle is called, because couleur is tested right after
                            ' the call. The helper runs even for anchors that fail the distance
                            ' test below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the anchor. For an anchor at Left 100 and Top 200, a
                            ' release at Left 137 gives 137 - 130 = 7 and snaps; Left 141 gives 11
                            ' and is ignored. Top must also be within 10 of 200.
                            If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left + 30) <= 10 And triangle12_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d side only couleur 3 or 4 is accepted. Any
                                ' other value for an anchor within range rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name stored in chiffre, and chiffred is
                                    ' taken right after it as the anchor's operand for row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is pinned to the exact offset because the later
                                    ' contact tests compare Top and Left with strict equality, not
                                    ' within the 10-pixel window.
                                    triangle12_5.Top = ctrl.Top
                                    triangle12_5.Left = (ctrl.Left) + 30
                                    ' Disabling marks the piece as placed, the same way the scans
                                    ' here recognise placed neighbours.
                                    triangle12_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong couleur on the anchor sends the piece back to the
                                    ' position of triangle12_2 and ends the handler, so no
                                    ' calculseul window opens and the counter stays unchanged.
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second contact for placement 1: a placed even-numbered piece whose Left is exactly 30
        ' more and whose Top is equal, so it sits directly right of the snapped piece. Its g side
        ' must be couleur 2 or 4, and its value goes to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this neighbour has no height check against
                            ' socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour even 1 pixel off the exact offset is not treated as
                                ' touching.
                                If (triangle12_5.Left + 30) = ctrl2.Left And (triangle12_5.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched second contact undoes the snap. The piece
                                        ' returns to the position of triangle12_2, becomes enabled
                                        ' again, and the handler ends with no window and no count.
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        triangle12_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third contact: a placed even-numbered piece exactly 53 pixels lower at the same Left.
        ' Its h side must be couleur 1 or 4, and its value becomes chiffre4h. Placement 3 snaps
        ' with the same 53-pixel step.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle12_5.Top + 53) = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand contact, a mismatch undoes the
                                        ' snap and re-enables the piece before leaving.
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        triangle12_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs whether or not an anchor was found. Any disabled odd-numbered
        ' piece (b equal to 1, 3 or 5) at exactly the same Top and Left sends the piece back. The
        ' name test is needed because triangle12_5 itself is in this odd series and is disabled
        ' after a snap.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
                                triangle12_5.Enabled = True
                                triangle12_5.Top = triangle12_2.Top
                                triangle12_5.Left = triangle12_2.Left
                                triangle12_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Placement 1 succeeded. A new calculseul is created and shown before its fields are
        ' filled, and row 1 pairs the anchor's chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then

            Dim res As New calculseul
            res.Show()
            ' operation picks the sign and the operand order: 1 keeps the pair in a fixed order
            ' for +, 2 and 4 put the larger value first, and 3 orders the pair at random for x.
            ' Any other value leaves row 1 unfilled.
            If operation = 1 Then
                res.chiffre1.Text = chiffre2d
                res.chiffre2.Text = chiffre1g
                res.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. chiffre2d 5 against chiffre1g 3
                ' shows as 5 - 3, and 2 against 3 shows as 3 - 2. Equal values take the Else
                ' branch and look the same.
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns at least 0 and less than 1, so 2 * Rnd() + 1 lies in [1, 3) and Int
                ' gives 1 or 2 with equal chance. A result of 1 puts the anchor's value first.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so 9 and 3 display as 9 : 3 whichever
                ' side each came from.
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand contact matched. It pairs that neighbour's
            ' chiffre3g with this piece's chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    res.chiffre3.Text = chiffre3g
                    res.chiffre4.Text = chiffre1d
                    res.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' chiffre1d is 9, so the neighbour's value goes first only when it is above 9.
                    ' A value of 4 shows as 9 - 4.
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = ":"
                End If

            End If

            ' Row 3 is filled only when the lower contact matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    res.chiffre5.Text = chiffre4h
                    res.chiffre6.Text = chiffre1b
                    res.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' chiffre1b is 1, so the lower neighbour's value goes first whenever it is
                    ' above 1.
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b

                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = ":"
                End If
            End If
            ' A missing contact shows "/" in its operand and result fields, and the result field
            ' is disabled, so only rows backed by a matched contact can be answered.
            If trd1 = 0 Then
                res.chiffre3.Text = "/"
                res.chiffre4.Text = "/"
                res.resultat2.Text = "/"

                res.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                res.chiffre5.Text = "/"
                res.chiffre6.Text = "/"

                res.resultat3.Text = "/"


                res.resultat3.Enabled = False
            End If
            ' The total field is disabled only when both extra rows are missing, which leaves a
            ' single operation.
            If trd1 = 0 And trh1 = 0 Then
                res.total.Text = "/"
                res.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two operand labels get nombrechiffre &
            ' " x" as a prefix. Row 1 always gets it inside this block; rows 2 and 3 follow their
            ' own contact flags.
            If chiffremultiple = 1 Then
                res.m1.Text = nombrechiffre & " x"
                res.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    res.m3.Text = nombrechiffre & " x"
                    res.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    res.m5.Text = nombrechiffre & " x"
                    res.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'triangle2
        If trg1 = 0 Then
            ' Placement 2 runs only when placement 1 found no anchor. The piece must be released
            ' near the spot 30 pixels left of a placed even-numbered piece that is higher than the
            ' socle1 limit, and that piece's g side must be couleur 2 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With an anchor at Left 100 the target is Left 70. A release at
                                ' 62 gives -8 and snaps; one at 58 gives -12 and does not.
                                If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left - 30) <= 10 And triangle12_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_5.Top = ctrl.Top
                                        triangle12_5.Left = ctrl.Left - 30
                                        triangle12_5.Enabled = False
                                        ' gauche is set to 1 only on this path.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second contact for placement 2: a placed even-numbered piece exactly 30 pixels left
            ' of the snapped position. Its d side must be couleur 3 or 4, and its value is kept in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle12_5.Left - 30) = ctrl2.Left And (triangle12_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in placement 1, a mismatch after the snap
                                            ' re-enables the piece and returns it to the position
                                            ' of triangle12_2.
                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower contact uses the same 53-pixel test and couleur rule as in placement 1,
            ' again filling chiffre4h but setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle12_5.Top + 53) = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check repeats the placement 1 check against the position placement 2
            ' may have just snapped to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Placement 2 result: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim res As New calculseul
                res.Show()
                If operation = 1 Then
                    res.chiffre1.Text = chiffre2g
                    res.chiffre2.Text = chiffre1d
                    res.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' chiffre1d is 9, so in subtraction and division the anchor's value goes first
                    ' only when it exceeds 9.
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Against chiffre1g of 3, a neighbour value of 3 or less goes second: 2
                        ' and 3 show as 3 - 2.
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b

                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"
                    End If
                End If

                ' The same "/" filling and disabling applies, keyed on the placement 2 flags.
                If trd2 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"

                    res.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"

                    res.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle3
        If trg1 = 0 And trg2 = 0 Then
            ' Placement 3 runs only when neither earlier placement found an anchor. The piece is
            ' tested against the spot 53 pixels above a placed even-numbered piece, whose h side
            ' must be couleur 1 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the Top difference makes an anchor at Top 300
                                ' target Top 247. A release at 250 gives 250 - 300 + 53 = 3 and
                                ' snaps; one at 260 gives 13 and does not. Left must be within 10
                                ' of the anchor's Left.
                                If triangle12_5.Top - ctrl.Top + 53 <= 10 And triangle12_5.Top - ctrl.Top + 53 >= -10 And triangle12_5.Left - ctrl.Left <= 10 And triangle12_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap uses the exact 53-pixel step so that the side
                                        ' tests below can use strict equality at this height.
                                        triangle12_5.Top = ctrl.Top - 53
                                        triangle12_5.Left = ctrl.Left
                                        triangle12_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Placement 3 checks both sides at the snapped height. This block looks 30 pixels left
            ' on the neighbour's d side (couleur 3 or 4, into chiffre3d).
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle12_5.Left - 30) = ctrl2.Left And (triangle12_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This block looks 30 pixels right on the neighbour's g side (couleur 2 or 4, into
            ' chiffre3g). Either side block sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle12_5.Left + 30) = ctrl3.Left And (triangle12_5.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again against the position placement 3 may have snapped to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then
                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Placement 3 result: row 1 pairs the lower anchor's chiffre2h with chiffre1b, and row
            ' 2 pairs chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim res As New calculseul
                res.Show()
                If operation = 1 Then
                    res.chiffre1.Text = chiffre2h
                    res.chiffre2.Text = chiffre1b
                    res.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' chiffre1b is 1, so the anchor's value leads in subtraction and division
                    ' whenever it is above 1.
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b

                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched contact again get "/" and a disabled result field, keyed
                ' on trd3 and trh3.
                If trd3 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"

                    res.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"

                    res.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If
                ' The nombrechiffre prefix follows the same per-row rule as in the other two
                ' placements.
                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each successful placement adds one to compteurtriangle and shows it in compteur.
        ' Rejected drops have already left through Exit Sub, so they never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A release that found no anchor in any placement sends the piece back to the position of
        ' triangle12_2. Enabled is left untouched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_5.Top = triangle12_2.Top
            triangle12_5.Left = triangle12_2.Left
        End If
    End Sub

End Class
