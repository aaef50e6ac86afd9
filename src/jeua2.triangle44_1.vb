' Places a dragged triangle piece on the board when a mouse button is released over it and, if it
' fits, opens an arithmetic exercise built from the numbers on the touching edges. The release
' handler tries three anchoring modes in turn: a placed piece to its left, a placed piece to its
' right, or a placed piece below it. Each mode snaps within a 10-pixel window and then looks for
' exact neighbours on the remaining edges. couleur_triangle and chiffrage are fed the name of the
' touched edge through the couleur1 and chiffre fields, and their results are read from couleur
' and from chiffred, chiffreg or chiffreh. On a mismatch the piece returns to triangle44_2's
' position; on success it is disabled, a calculseul form is filled and the placement counter goes
' up.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle44_1. Outside the right-click case it
    ''' tries three anchoring modes, each only when the earlier ones found no anchor, and the trg1,
    ''' trg2 and trg3 flags record which one snapped the piece. Every mode keeps the same order:
    ''' snap to an anchor within tolerance, look for exact neighbours, refuse an overlap, then open
    ''' the exercise form. A colour mismatch or an overlap restores the position and leaves through
    ''' Exit Sub before the counter at the end is reached.
    ''' </summary>
    Private Sub triangle44_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_1.MouseUpEvent
        ' A right click swaps to the triangle44_2 image. The checks below do not run.
        If e.button = 2 Then triangle44_1.Visible = False : triangle44_2.Visible = True : triangle44_2.BringToFront() : Exit Sub
        ' Only a left release clears _mouseDown; the placement logic below still runs for any
        ' button other than the right one.
        If e.button = 1 Then _mouseDown = False
        ' These flags are class fields that persist between releases, so all nine are cleared
        ' first. trgN marks that mode N found its anchor, and trdN and trhN mark that rows 2 and 3
        ' of that mode's exercise have a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers. The exercise pairs chiffre1g with a neighbour on the left,
        ' chiffre1d with one on the right and chiffre1b with one below, so these values stand for
        ' the left, right and bottom edges.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 6
        ' Mode 1 looks for an anchor among every name from triangle1_2 to triangle61_6 that has an
        ' even suffix. For each of those 183 names the whole Panel1.Controls collection is walked.
        ' The loop does not stop at the first hit, so a later match can snap the piece again.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, which is the state this handler gives a
                        ' piece once it has snapped in place. The second test keeps only controls
                        ' whose Top lies more than one triangle height (triangle1_1.Height) above
                        ' socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the number and suffix: triangle12_4 gives coul12_4d. The length 12
                            ' only caps how much is taken.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set just before this call and couleur is read right
                            ' after it, so the call is what links the two shared fields for this
                            ' edge.
                            couleur_triangle()
                            ' The 10-pixel window is centred 30 px right of the anchor. Example:
                            ' with the anchor at Left 120, Top 100 and the piece dropped at Left
                            ' 147, Top 98, 147 - 150 = -3 and 98 - 100 = -2 both fall inside, so
                            ' the piece snaps to Left 150, Top 100.
                            If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And triangle44_1.Left - (ctrl.Left + 30) <= 10 And triangle44_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d-suffixed edge any code from 1 to 4 is
                                ' accepted. Any other value sends the piece back and ends the
                                ' handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage receives the same coul name through chiffre.
                                    ' chiffred is read again by later steps, so the anchor's value
                                    ' is kept in chiffre2d for the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the piece exactly. The neighbour and overlap
                                    ' checks further down compare coordinates with = and no
                                    ' tolerance, so they depend on this alignment.
                                    triangle44_1.Top = ctrl.Top
                                    triangle44_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed: a disabled WinForms
                                    ' control takes no mouse input, and the piece now counts as a
                                    ' placed control in scans like these.
                                    triangle44_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' No colour match, so the piece goes back to wherever
                                    ' triangle44_2 sits. That position serves as its resting spot
                                    ' throughout this handler.
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    ' Leaving here skips the neighbour checks, the exercise form
                                    ' and the counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Row 2 of mode 1 looks for a placed even-suffixed piece exactly 30 px to the right on the
        ' same Top, and judges it by its g-suffixed colour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap above aligned the
                                ' piece. A neighbour that is off by one pixel is ignored rather
                                ' than rejected.
                                If triangle44_1.Left + 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                    ' This edge accepts codes 2 and 4 only, so codes 1 and 3 count
                                    ' as a mismatch.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The right neighbour's number is kept in chiffre3g and
                                        ' later paired with the piece's right edge in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the piece, so a mismatch
                                        ' here must also re-enable it on the way back, or it would
                                        ' stay disabled at triangle44_2's position.
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Row 3 of mode 1 looks for a placed piece exactly 53 px lower with the same Left, and
        ' checks its h-suffixed colour.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' 53 px is the vertical step used throughout this handler.
                                ' Example: a piece at Top 100 pairs with a control at Top 153.
                                If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 fit this bottom edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' All three modes store the number found below the piece
                                        ' in the same field, chiffre4h.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: it scans the odd-suffixed names (_1, _3, _5) for a placed piece sitting
        ' at exactly the same Top and Left as this one, and rejects the drop if it finds one.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required: once snapped, triangle44_1 is itself a
                            ' disabled control with an odd suffix at these exact coordinates, so
                            ' without the test it would match itself and always be rejected.
                            If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                triangle44_1.Enabled = True
                                triangle44_1.Top = triangle44_2.Top
                                triangle44_1.Left = triangle44_2.Left
                                triangle44_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Mode 1 succeeded, so the exercise is built. Row 1 always pairs the anchor's number with
        ' the piece's left edge, while rows 2 and 3 are filled only when their neighbours were
        ' found.
        If trg1 = 1 Then
            ' A new calculseul instance is created for every successful placement. Show does not
            ' wait, so the form is already visible while the assignments below fill it.
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x, 4 gives :. Any other
            ' value leaves this row's operands and sign untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first. An anchor of 5 against a left
                    ' edge of 2 gives 5 - 2, and an anchor of 1 gives 2 - 1. Equal numbers take
                    ' the Else branch, which produces the same text.
                    If chiffre2d > chiffre1g Then
                        calc.chiffre1.Text = chiffre2d
                        calc.chiffre2.Text = chiffre1g
                    Else
                        calc.chiffre1.Text = chiffre1g
                        calc.chiffre2.Text = chiffre2d
                    End If
                    calc.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2 with about equal chance, which makes the order of the two
                        ' factors random. Randomize reseeds the generator before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre1.Text = chiffre2d
                            calc.chiffre2.Text = chiffre1g
                        Else
                            calc.chiffre1.Text = chiffre1g
                            calc.chiffre2.Text = chiffre2d
                        End If
                        calc.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger number first, so 6 and 2 give 6 : 2.
                            ' Whether the quotient comes out whole is not checked here.
                            If chiffre2d > chiffre1g Then
                                calc.chiffre1.Text = chiffre2d
                                calc.chiffre2.Text = chiffre1g
                            Else
                                calc.chiffre1.Text = chiffre1g
                                calc.chiffre2.Text = chiffre2d
                            End If
                            calc.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with the piece's right edge chiffre1d,
            ' using the same four sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calc.chiffre3.Text = chiffre3g
                            calc.chiffre4.Text = chiffre1d
                        Else
                            calc.chiffre3.Text = chiffre1d
                            calc.chiffre4.Text = chiffre3g
                        End If
                        calc.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre3.Text = chiffre3g
                                calc.chiffre4.Text = chiffre1d
                            Else
                                calc.chiffre3.Text = chiffre1d
                                calc.chiffre4.Text = chiffre3g
                            End If
                            calc.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calc.chiffre3.Text = chiffre3g
                                    calc.chiffre4.Text = chiffre1d
                                Else
                                    calc.chiffre3.Text = chiffre1d
                                    calc.chiffre4.Text = chiffre3g
                                End If
                                calc.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the number below, chiffre4h, with the bottom edge chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre5.Text = chiffre4h
                                calc.chiffre6.Text = chiffre1b
                            Else
                                calc.chiffre5.Text = chiffre1b
                                calc.chiffre6.Text = chiffre4h
                            End If
                            calc.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calc.chiffre5.Text = chiffre4h
                                    calc.chiffre6.Text = chiffre1b
                                Else
                                    calc.chiffre5.Text = chiffre1b
                                    calc.chiffre6.Text = chiffre4h
                                End If
                                calc.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a neighbour is filled with slashes and its answer box is disabled, so
            ' answers can only be typed for rows that hold real pairs.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only row 1 is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by x. Row 1's labels are always set, and rows 2 and 3 are set only when
            ' present.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 runs only when mode 1 found no anchor. It looks for a placed even-suffixed piece
        ' on this piece's right and tests that anchor's g-suffixed colour.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now centred 30 px left of the anchor.
                                ' Example: with the anchor at Left 180 and the piece dropped at
                                ' Left 155, 155 - 150 = 5, so the piece snaps to Left 150.
                                If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And triangle44_1.Left - (ctrl.Left - 30) <= 10 And triangle44_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge takes codes 2 and 4, the same rule as
                                    ' the g check in mode 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Each mode keeps its anchor's number in its own field:
                                        ' chiffre2d, chiffre2g or chiffre2h.
                                        chiffre2g = chiffreg
                                        triangle44_1.Top = ctrl.Top
                                        triangle44_1.Left = ctrl.Left - 30
                                        triangle44_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' at the top of this handler, which never reads it.
                                        gauche = 1
                                    Else
                                        ' This mismatch needs no re-enable, because the piece is
                                        ' disabled only after a successful colour check.
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 of mode 2 looks the other way: a placed piece exactly 30 px further left,
            ' checked through its d-suffixed name. Example: an anchor at 180 snaps the piece to
            ' 150, so this neighbour must sit at Left 120.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                        ' As in mode 1, the d edge accepts any code from 1 to 4.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The row under the piece is checked exactly as in mode 1 and writes to the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as after mode 1, repeated because the piece may now sit at a
            ' different spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2's exercise mirrors mode 1's with the sides swapped. Row 1 pairs the anchor's
            ' g number with the piece's right edge, and row 2 pairs the left neighbour's d number
            ' with the piece's left edge.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger first again: an anchor of 4 against the right edge of 3 gives 4 -
                        ' 3, while an anchor of 1 gives 3 - 1.
                        If chiffre2g > chiffre1d Then
                            calc.chiffre1.Text = chiffre2g
                            calc.chiffre2.Text = chiffre1d
                        Else
                            calc.chiffre1.Text = chiffre1d
                            calc.chiffre2.Text = chiffre2g
                        End If
                        calc.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre1.Text = chiffre2g
                                calc.chiffre2.Text = chiffre1d
                            Else
                                calc.chiffre1.Text = chiffre1d
                                calc.chiffre2.Text = chiffre2g
                            End If
                            calc.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calc.chiffre1.Text = chiffre2g
                                    calc.chiffre2.Text = chiffre1d
                                Else
                                    calc.chiffre1.Text = chiffre1d
                                    calc.chiffre2.Text = chiffre2g
                                End If
                                calc.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 of mode 2 uses chiffre3d, filled by the left-neighbour check, against
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc.chiffre3.Text = chiffre3d
                                calc.chiffre4.Text = chiffre1g
                            Else
                                calc.chiffre3.Text = chiffre1g
                                calc.chiffre4.Text = chiffre3d
                            End If
                            calc.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc.chiffre3.Text = chiffre3d
                                    calc.chiffre4.Text = chiffre1g
                                Else
                                    calc.chiffre3.Text = chiffre1g
                                    calc.chiffre4.Text = chiffre3d
                                End If
                                calc.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc.chiffre3.Text = chiffre3d
                                        calc.chiffre4.Text = chiffre1g
                                    Else
                                        calc.chiffre3.Text = chiffre1g
                                        calc.chiffre4.Text = chiffre3d
                                    End If
                                    calc.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 uses the same pair as in mode 1, chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calc.chiffre5.Text = chiffre4h
                                calc.chiffre6.Text = chiffre1b
                            Else
                                calc.chiffre5.Text = chiffre1b
                                calc.chiffre6.Text = chiffre4h
                            End If
                            calc.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc.chiffre5.Text = chiffre4h
                                    calc.chiffre6.Text = chiffre1b
                                Else
                                    calc.chiffre5.Text = chiffre1b
                                    calc.chiffre6.Text = chiffre4h
                                End If
                                calc.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calc.chiffre5.Text = chiffre4h
                                        calc.chiffre6.Text = chiffre1b
                                    Else
                                        calc.chiffre5.Text = chiffre1b
                                        calc.chiffre6.Text = chiffre4h
                                    End If
                                    calc.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are blanked with slashes and their answer boxes disabled, driven by
                ' this mode's own flags.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' The m labels follow the same rule as in mode 1, driven by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 runs only if neither side anchor was found. It looks for a placed even-suffixed
        ' piece directly below and checks it through its h-suffixed colour.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window is centred 53 px above the anchor. Example: with the
                                ' anchor at Top 200, Left 90 and the piece dropped at Top 150,
                                ' Left 95, 150 - 200 + 53 = 3 and 95 - 90 = 5, both within 10, so
                                ' the piece snaps to Top 147, Left 90.
                                If triangle44_1.Top - ctrl.Top + 53 <= 10 And triangle44_1.Top - ctrl.Top + 53 >= -10 And triangle44_1.Left - ctrl.Left <= 10 And triangle44_1.Left - ctrl.Left >= -10 Then
                                    ' Codes 1 and 4 fit, as in the bottom-edge checks of the other
                                    ' modes.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly 53 px above the anchor, so
                                        ' the side checks that follow can compare its Top with =.
                                        triangle44_1.Top = ctrl.Top - 53
                                        triangle44_1.Left = ctrl.Left
                                        triangle44_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece resting on its anchor, a left neighbour is looked up exactly 30 px to
            ' the left through a d-suffixed name, and a match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A right neighbour exactly 30 px to the right, found through a g-suffixed name,
            ' stores chiffre3g and sets the same trd3 flag, so either side check can mark row 2 as
            ' present.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle44_1.Left + 30 = ctrl3.Left And triangle44_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs once more, now after the vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of mode 3 pairs the number under the piece, chiffre2h, with the bottom edge
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calc.chiffre1.Text = chiffre2h
                            calc.chiffre2.Text = chiffre1b
                        Else
                            calc.chiffre1.Text = chiffre1b
                            calc.chiffre2.Text = chiffre2h
                        End If
                        calc.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre1.Text = chiffre2h
                                calc.chiffre2.Text = chiffre1b
                            Else
                                calc.chiffre1.Text = chiffre1b
                                calc.chiffre2.Text = chiffre2h
                            End If
                            calc.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calc.chiffre1.Text = chiffre2h
                                    calc.chiffre2.Text = chiffre1b
                                Else
                                    calc.chiffre1.Text = chiffre1b
                                    calc.chiffre2.Text = chiffre2h
                                End If
                                calc.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 of mode 3 is written from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc.chiffre3.Text = chiffre3d
                                calc.chiffre4.Text = chiffre1g
                            Else
                                calc.chiffre3.Text = chiffre1g
                                calc.chiffre4.Text = chiffre3d
                            End If
                            calc.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc.chiffre3.Text = chiffre3d
                                    calc.chiffre4.Text = chiffre1g
                                Else
                                    calc.chiffre3.Text = chiffre1g
                                    calc.chiffre4.Text = chiffre3d
                                End If
                                calc.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc.chiffre3.Text = chiffre3d
                                        calc.chiffre4.Text = chiffre1g
                                    Else
                                        calc.chiffre3.Text = chiffre1g
                                        calc.chiffre4.Text = chiffre3d
                                    End If
                                    calc.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 follows trh3 and uses the same chiffre4h and chiffre1b pair as the other
                ' modes.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calc.chiffre5.Text = chiffre4h
                                calc.chiffre6.Text = chiffre1b
                            Else
                                calc.chiffre5.Text = chiffre1b
                                calc.chiffre6.Text = chiffre4h
                            End If
                            calc.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc.chiffre5.Text = chiffre4h
                                    calc.chiffre6.Text = chiffre1b
                                Else
                                    calc.chiffre5.Text = chiffre1b
                                    calc.chiffre6.Text = chiffre4h
                                End If
                                calc.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calc.chiffre5.Text = chiffre4h
                                        calc.chiffre6.Text = chiffre1b
                                    Else
                                        calc.chiffre5.Text = chiffre1b
                                        calc.chiffre6.Text = chiffre4h
                                    End If
                                    calc.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Blanking for mode 3 follows trd3 and trh3, the same way as in the other modes.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This point is reached only when no check has exited early. Any mode that snapped counts
        ' as one placement, however many rows its exercise has.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            ' compteur shows the running total kept in compteurtriangle, which this handler never
            ' clears.
            compteur.Text = compteurtriangle
        End If
        ' Nothing fell inside any snap window, so the piece goes back to triangle44_2's position.
        ' It was never disabled on this path, so it needs no re-enable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_1.Top = triangle44_2.Top
            triangle44_1.Left = triangle44_2.Left
        End If
    End Sub

End Class
