' Handles the release of the draggable piece triangle12_3 on Panel1. A right-click swaps it for
' triangle12_4; any other release tries to snap it against a placed (disabled) triangle. Three
' stages are tried in order: a placed piece about 30 px to its left, then one about 30 px to its
' right, then one about 53 px below. The first stage that snaps sets trg1, trg2 or trg3, and
' exact-position scans then pick up the other touching neighbours. Each contact must pass a
' couleur test through couleur1 and couleur_triangle, and each accepted value is fetched through
' chiffre and chiffrage. A stage that snaps shows a new calculseul window with one equation row
' per touching side; a rejected contact or an exact overlap sends the piece back to triangle12_2's
' position and ends the handler.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle12_3. The state for the whole drop lives in the
    ''' trg, trd and trh flags and the chiffre fields, none of which are declared here, so they are
    ''' reset below before any scan reads them. Every rejection leaves through Exit Sub, so the
    ''' counter update and the final snap-back run only when no scan rejected the drop.
    ''' </summary>
    Private Sub triangle12_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_3.MouseUpEvent
        ' Button 2 (right) hides this piece and shows triangle12_4 in its place. The placement scans
        ' below do not run for triangle12_3.
        If e.button = 2 Then
            triangle12_3.Visible = False
            triangle12_4.Visible = True
            ' BringToFront puts triangle12_4 at the top of the z-order, so it is drawn over the
            ' neighbouring pieces.
            triangle12_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs the
        ' placement scans and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' trg1, trg2 and trg3 record which first-stage snap succeeded. trd and trh record the
        ' extra neighbours found for that stage. All of them must start at 0, because the stage
        ' gates and the equation rows below test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own operands, shown by how the rows pair them: 9 faces a
        ' neighbour on the left, 1 faces a neighbour on the right and 3 faces the piece below.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3
        ' First stage: look for a placed piece lying about 30 px to the left. Names are built as
        ' triangle<a>_<b> with a from 1 to 61 and b in 2, 4 and 6, so this piece, with suffix 3,
        ' is never a candidate. Each of the 183 names costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In (Panel1.Controls)
                    If ctrl.Name = triangle Then
                        ' In this handler a disabled control counts as placed. Only anchors whose
                        ' Top is above socle1.Top minus triangle1_1's height qualify here; the
                        ' later neighbour scans drop this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight-letter prefix, so triangle5_4
                            ' gives couleur1 = coul5_4d. The d suffix is the anchor's side that
                            ' faces this piece, because the anchor sits to its left.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' before it and the test must follow it.
                            couleur_triangle()
                            ' This is a ±10 px box around the spot 30 px to the right of the
                            ' anchor. Example: an anchor at Left 100, Top 200 and the piece
                            ' dropped at Left 135, Top 195 give differences 5 and -5, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And (triangle12_3.Left - (ctrl.Left + 30) <= 10 And triangle12_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 accepts a contact on this side. Any other
                                ' value sends the piece back to triangle12_2's position and ends
                                ' the handler without opening a window.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is handed the same coul name, and its result is
                                    ' read from chiffred. That value becomes chiffre2d, the row 1
                                    ' operand paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle12_3.Top = ctrl.Top
                                    triangle12_3.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same way the scans
                                    ' here test every other piece.
                                    triangle12_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second pass for the left-anchor stage: look for a placed piece exactly 30 px to the
        ' right at the same Top. Equality is exact here, so only a piece at that precise offset
        ' counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In (Panel1.Controls)
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches this piece with its g side, so
                                ' the g suffix is used; couleur 1 or 4 accepts it, and its value
                                ' fills chiffre3g for row 2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_3.Left + 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left

                                        ' Re-enabling undoes the disable applied when the piece
                                        ' snapped, so the piece can be moved again and no longer
                                        ' counts as placed.
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third pass: a placed piece exactly 53 px lower at the same Left touches this piece's
        ' lower side. Its h value is accepted for couleur 3 or 4 and is paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In (Panel1.Controls)
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        ' As with the right neighbour, a rejection here must undo
                                        ' the placement made by the snap.
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not the first stage snapped. It scans the odd
        ' suffixes 1, 3 and 5, which include this piece's own name, hence the name exclusion. A
        ' placed piece at exactly the same Top and Left invalidates the drop and returns the piece
        ' to triangle12_2's position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In (Panel1.Controls)
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                triangle12_3.Enabled = True
                                triangle12_3.Top = triangle12_2.Top
                                triangle12_3.Left = triangle12_2.Left
                                triangle12_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snapped left-anchor stage opens a new calculseul window. Row 1 always pairs the
        ' anchor's d value, chiffre2d, with chiffre1g.
        If trg1 = 1 Then
            Dim calculseul5 As New calculseul
            calculseul5.Show()
            ' operation selects the sign. For 1, addition keeps the anchor value first: with
            ' chiffre2d = 4 the row reads 4 + 9.
            If operation = 1 Then
                calculseul5.chiffre1.Text = chiffre2d
                calculseul5.chiffre2.Text = chiffre1g
                calculseul5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first. With chiffre2d = 4, the test 4 > 9
                ' fails and the row reads 9 - 4; equal values take the Else order, which shows the
                ' same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(Rnd() * 2 + 1) is 1 or 2 and the two
                ' factors appear in random order. Randomize reseeds from the system timer on every
                ' call.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first, so with chiffre2d = 4 the row reads
                ' 9 : 4.
                If chiffre2d > chiffre1g Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour was accepted. It pairs chiffre3g with
            ' this piece's chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul5.chiffre3.Text = chiffre3g
                    calculseul5.chiffre4.Text = chiffre1d
                    calculseul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul5.chiffre5.Text = chiffre4h
                    calculseul5.chiffre6.Text = chiffre1b
                    calculseul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour is blanked with slashes and its answer box disabled, so
            ' the window only asks for the equations that exist.
            If trd1 = 0 Then
                calculseul5.chiffre3.Text = "/"
                calculseul5.chiffre4.Text = "/"
                calculseul5.resultat2.Text = "/"
                calculseul5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul5.chiffre5.Text = "/"
                calculseul5.chiffre6.Text = "/"
                calculseul5.resultat3.Text = "/"
                calculseul5.resultat3.Enabled = False
            End If
            ' With only row 1 present there is nothing to add up, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul5.total.Text = "/"
                calculseul5.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand of each filled row gets the label
            ' nombrechiffre followed by x. m1 and m2 belong to row 1, which is always present once
            ' a stage has snapped.
            If chiffremultiple = 1 Then
                calculseul5.m1.Text = nombrechiffre & " x"
                calculseul5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul5.m3.Text = nombrechiffre & " x"
                    calculseul5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul5.m5.Text = nombrechiffre & " x"
                    calculseul5.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' Second stage, tried only when no left anchor was found: look for a placed piece about 30
        ' px to the right, using the anchor's g value with couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 300, Top 200 and the piece at Left
                                ' 265, Top 208 give differences -5 and 8, both within ±10, so the
                                ' piece snaps to Left 270, Top 200.
                                If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And triangle12_3.Left - (ctrl.Left - 30) <= 10 And triangle12_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_3.Top = ctrl.Top
                                        triangle12_3.Left = ctrl.Left - 30
                                        triangle12_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this stage; nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exact-offset search for a left neighbour 30 px away. Its d side faces this piece and
            ' must have couleur 2 or 4, and its value fills chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left

                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour search, the same as in the first stage; it writes the shared
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left
                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first stage, run whether or not this stage snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row 1 pairs the right anchor's chiffre2g with chiffre1d, row 2 pairs
            ' the left neighbour's chiffre3d with chiffre1g, and row 3 is built as before.
            If trg2 = 1 Then
                Dim calculseul5 As New calculseul
                calculseul5.Show()
                If operation = 1 Then
                    calculseul5.chiffre1.Text = chiffre2g
                    calculseul5.chiffre2.Text = chiffre1d
                    calculseul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Here the right anchor's value is compared with chiffre1d = 1. With chiffre2g
                    ' = 5 the row reads 5 - 1.
                    If chiffre2g > chiffre1d Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre3.Text = chiffre3d
                        calculseul5.chiffre4.Text = chiffre1g
                        calculseul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                        calculseul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul5.chiffre3.Text = "/"
                    calculseul5.chiffre4.Text = "/"
                    calculseul5.resultat2.Text = "/"
                    calculseul5.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul5.chiffre5.Text = "/"
                    calculseul5.chiffre6.Text = "/"
                    calculseul5.resultat3.Text = "/"
                    calculseul5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul5.total.Text = "/"
                    calculseul5.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul5.m1.Text = nombrechiffre & " x"
                    calculseul5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul5.m3.Text = nombrechiffre & " x"
                        calculseul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul5.m5.Text = nombrechiffre & " x"
                        calculseul5.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third stage, tried only when neither side anchor was found: look for a placed piece
        ' below this one.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 moves the test point to 53 px above the anchor. Example:
                                ' an anchor at Top 300 with the piece at Top 250 gives 250 - 300 +
                                ' 53 = 3, inside ±10, so the piece snaps to Top 247 at the
                                ' anchor's Left.
                                If triangle12_3.Top - ctrl.Top + 53 <= 10 And triangle12_3.Top - ctrl.Top + 53 >= -10 And
                                 triangle12_3.Left - ctrl.Left <= 10 And triangle12_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h value becomes chiffre2h, which is paired
                                        ' with chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle12_3.Top = ctrl.Top - 53
                                        triangle12_3.Left = ctrl.Left
                                        triangle12_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at an exact 30 px offset, d side, couleur 2 or 4. It sets trd3 and
            ' chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left

                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour at an exact 30 px offset, g side, couleur 1 or 4. It sets trd3 and
            ' stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_3.Left + 30 = ctrl3.Left And triangle12_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left

                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the earlier stages, including the exclusion of this piece's
            ' own name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the lower anchor's chiffre2h with chiffre1b, and row 2 shows chiffre3d
            ' against chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calculseul5 As New calculseul
                calculseul5.Show()
                If operation = 1 Then
                    calculseul5.chiffre1.Text = chiffre2h
                    calculseul5.chiffre2.Text = chiffre1b
                    calculseul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre3.Text = chiffre3d
                        calculseul5.chiffre4.Text = chiffre1g
                        calculseul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                        calculseul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = ":"
                    End If
                End If
                ' Same blanking rules as in the other stages, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul5.chiffre3.Text = "/"
                    calculseul5.chiffre4.Text = "/"
                    calculseul5.resultat2.Text = "/"
                    calculseul5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul5.chiffre5.Text = "/"
                    calculseul5.chiffre6.Text = "/"
                    calculseul5.resultat3.Text = "/"
                    calculseul5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul5.total.Text = "/"
                    calculseul5.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul5.m1.Text = nombrechiffre & " x"
                    calculseul5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul5.m3.Text = nombrechiffre & " x"
                        calculseul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul5.m5.Text = nombrechiffre & " x"
                        calculseul5.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Any successful first-stage snap counts as one placed piece, and compteur shows the
        ' running total. Drops that left early through a rejection never reach this point, so they
        ' are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no stage snapped, the piece goes back to triangle12_2's position, the same place
        ' every rejection sends it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_3.Top = triangle12_2.Top
            triangle12_3.Left = triangle12_2.Left
        End If
    End Sub

End Class
