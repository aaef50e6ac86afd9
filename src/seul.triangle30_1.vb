' Handles the release of the draggable piece triangle30_1 on Panel1. A right release swaps it for
' triangle30_2; any other release tries to snap it beside a piece already fixed on the board.
' Three placements are tried in turn, each only when the earlier ones found nothing: right of a
' placed piece, then left of one, then above one. Each placement hands a "coul…" name to
' couleur_triangle and reads couleur to accept or reject the touching side. It then looks for
' further exact neighbours and undoes the drop if the cell is already occupied. Accepted sides get
' their values from chiffrage and are paired with this piece's fixed side values in a new
' calculseul form, while compteurtriangle counts each successful placement.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle30_1 and returns nothing; its result is all side
    ''' effects on shared state: the piece's position and Enabled flag, the tr* match flags, the
    ''' chiffre* operand fields, the counter, and on success a newly opened calculseul form. The
    ''' loop variables, names and result fields used here are not declared in this method, so their
    ''' values persist between calls.
    ''' </summary>
    Private Sub triangle30_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_1.MouseUpEvent
        ' In the VB mouse button convention, 2 is the right button and 1 the left. The placement
        ' checks below do not run after a right release.
        If (e.button = 2) Then
            ' The alternate piece takes the place of triangle30_1 on screen and is put on top of
            ' overlapping controls; no snapping, checking or counting happens for this release.
            triangle30_1.Visible = False
            triangle30_2.Visible = True
            triangle30_2.BringToFront()
            ' Leaving here keeps every flag and operand field from the previous release untouched.
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only button 1 clears _mouseDown, but the placement logic below runs for any button
            ' other than 2.
            _mouseDown = False

        End If
        ' Match flags are fields, so they are reset on each release to keep an earlier drop from
        ' leaking into this one. Set 1 belongs to the right-of-anchor placement, set 2 to
        ' left-of-anchor and set 3 to above-anchor; the g flag of each set records the snapping
        ' contact, the d and h flags the extra contacts that fill rows two and three of the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values of this piece's sides: chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, chiffre1b with a neighbour's h value.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 4



        ' First attempt: place triangle30_1 to the right of a placed piece. Every candidate name
        ' from triangle1_2 to triangle61_6 is looked up by a full scan of Panel1.Controls, so one
        ' pass does 183 scans; a name with no control behind it matches nothing.
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are tried as neighbours here; the occupied-cell test
            ' further down uses the odd suffixes, the same parity as triangle30_1.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Enabled = False is the placed marker that this handler itself sets on a
                        ' snap, so pieces not yet fixed are ignored. The Top test drops pieces
                        ' lying low near socle1: with socle1.Top = 500 and a piece height of 53,
                        ' only pieces with Top below 447 can serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix, and a
                            ' length of 12 covers the longest name, so "triangle12_4" becomes
                            ' "coul12_4d"; the d names the anchor's side that this piece touches
                            ' when it lies at ctrl.Left + 30.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is the input handed to couleur_triangle through shared
                            ' state; the test below reads couleur after the call.
                            couleur_triangle()

                            ' Snap tolerance of 10 pixels each way around the cell right of the
                            ' anchor. With the anchor at Left 200, Top 100, a drop at Left 236,
                            ' Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, both inside, so it
                            ' snaps to Left 230, Top 100; a drop at Left 242 gives 12 and is
                            ' ignored.
                            If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left + 30) <= 10 And triangle30_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 2 and 4 accept a contact on the anchor's d side; any
                                ' other colour rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is chiffrage's input; the d-side result chiffred is
                                    ' copied at once into chiffre2d, the anchor's operand for row
                                    ' one of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping copies the anchor's grid coordinates exactly, which
                                    ' the exact-equality neighbour tests below depend on.
                                    triangle30_1.Top = ctrl.Top
                                    triangle30_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so later scans by other
                                    ' pieces see it as an anchor; the rejection paths below
                                    ' restore Enabled.
                                    triangle30_1.Enabled = False
                                    ' trg1 gates both further contact checks, the form, the
                                    ' counter and blocks the left and above attempts.
                                    trg1 = 1

                                Else
                                    ' Rejection sends the piece back to triangle30_2's position
                                    ' and leaves; trg1 stays 0, so no form opens and the counter
                                    ' does not move.
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' After a snap, look for a placed piece exactly one cell (30 px) to the right at the same
        ' Top; no tolerance applies because both pieces now sit on grid coordinates.
        If (trg1 = 1) Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                ' That piece's g side faces triangle30_1's right side, so its g
                                ' colour and value are fetched.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle30_1.Left + 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 accepts the extra contact. Any other colour
                                    ' undoes the snap, restoring position and Enabled, and leaves
                                    ' the handler, so even the already accepted first contact
                                    ' yields no form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later set against this piece's right value
                                        ' chiffre1d in row two.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Same check downward: a placed piece exactly 53 px lower at the same Left touches this
        ' piece's bottom through its h side. It is accepted for colour 1 or 4 and recorded as
        ' chiffre4h for row three.
        If (trg1 = 1) Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If


        '#################### triangles en bas ##################################################################################################################



        For h = 1 To 61
            ' Occupied-cell test: a placed odd-suffixed piece at exactly triangle30_1's Top and
            ' Left means the cell is taken; the name check keeps triangle30_1 from matching
            ' itself. It runs whether or not a snap happened and after the contact checks, so a
            ' drop onto a taken cell is undone even when its contacts matched.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then
                                triangle30_1.Enabled = True
                                triangle30_1.Top = triangle30_2.Top
                                triangle30_1.Left = triangle30_2.Left
                                triangle30_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next

        Next


        ' A right-of-anchor snap that survived every check opens a new calculseul instance, one
        ' per successful drop, and switches on Timer2 and valide with it.
        If (trg1 = 1) Then
            Dim Form29 As calculseul
            Form29 = New calculseul
            Form29.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the operator: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division shown as ":". Row one pairs the anchor's chiffre2d with this piece's left
            ' value chiffre1g.
            If (operation = 1) Then
                Form29.chiffre1.Text = chiffre2d
                Form29.chiffre2.Text = chiffre1g
                Form29.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' Subtraction shows the larger value first so the difference is not negative:
                ' chiffre2d = 3 and chiffre1g = 9 display as 9 - 3.
                If (chiffre2d > chiffre1g) Then
                    Form29.chiffre1.Text = chiffre2d
                    Form29.chiffre2.Text = chiffre1g
                Else
                    Form29.chiffre1.Text = chiffre1g
                    Form29.chiffre2.Text = chiffre2d
                End If
                Form29.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Randomize reseeds from the system timer; Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with equal chance and only decides which factor is shown
                ' first.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    Form29.chiffre1.Text = chiffre2d
                    Form29.chiffre2.Text = chiffre1g
                Else
                    Form29.chiffre1.Text = chiffre1g
                    Form29.chiffre2.Text = chiffre2d
                End If
                Form29.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division also puts the larger value first, so 3 and 9 display as 9 : 3.
                If (chiffre2d > chiffre1g) Then
                    Form29.chiffre1.Text = chiffre2d
                    Form29.chiffre2.Text = chiffre1g
                Else
                    Form29.chiffre1.Text = chiffre1g
                    Form29.chiffre2.Text = chiffre2d
                End If
                Form29.signe1.Text = ":"
            End If



            ' Row two is filled only when the right-hand contact was found: its g value against
            ' chiffre1d, with the same operator and ordering rules as row one.
            If (trd1 = 1) Then

                If (operation = 1) Then
                    Form29.chiffre3.Text = chiffre3g
                    Form29.chiffre4.Text = chiffre1d
                    Form29.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        Form29.chiffre3.Text = chiffre3g
                        Form29.chiffre4.Text = chiffre1d
                    Else
                        Form29.chiffre3.Text = chiffre1d
                        Form29.chiffre4.Text = chiffre3g
                    End If
                    Form29.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        Form29.chiffre3.Text = chiffre3g
                        Form29.chiffre4.Text = chiffre1d
                    Else
                        Form29.chiffre3.Text = chiffre1d
                        Form29.chiffre4.Text = chiffre3g
                    End If
                    Form29.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        Form29.chiffre3.Text = chiffre3g
                        Form29.chiffre4.Text = chiffre1d
                    Else
                        Form29.chiffre3.Text = chiffre1d
                        Form29.chiffre4.Text = chiffre3g
                    End If
                    Form29.signe2.Text = ":"
                End If
            End If

            ' Row three sets the lower contact's h value against this piece's bottom value
            ' chiffre1b.
            If (trh1 = 1) Then

                If (operation = 1) Then
                    Form29.chiffre5.Text = chiffre4h
                    Form29.chiffre6.Text = chiffre1b
                    Form29.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4h > chiffre1b) Then
                        Form29.chiffre5.Text = chiffre4h
                        Form29.chiffre6.Text = chiffre1b
                    Else
                        Form29.chiffre5.Text = chiffre1b
                        Form29.chiffre6.Text = chiffre4h
                    End If
                    Form29.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        Form29.chiffre5.Text = chiffre4h
                        Form29.chiffre6.Text = chiffre1b
                    Else
                        Form29.chiffre5.Text = chiffre1b
                        Form29.chiffre6.Text = chiffre4h
                    End If
                    Form29.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4h > chiffre1b) Then
                        Form29.chiffre5.Text = chiffre4h
                        Form29.chiffre6.Text = chiffre1b
                    Else
                        Form29.chiffre5.Text = chiffre1b
                        Form29.chiffre6.Text = chiffre4h
                    End If
                    Form29.signe3.Text = ":"
                End If
            End If


            ' Rows without a contact get "/" in both operands and in their result box, which is
            ' disabled, so only rows with real operands can be answered.
            If (trd1 = 0) Then
                Form29.chiffre3.Text = "/"
                Form29.chiffre4.Text = "/"
                Form29.resultat2.Text = "/"
                Form29.resultat2.Enabled = False
            End If
            If (trh1 = 0) Then
                Form29.chiffre5.Text = "/"
                Form29.chiffre6.Text = "/"
                Form29.resultat3.Text = "/"
                Form29.resultat3.Enabled = False
            End If
            ' With both extra rows empty the total box is blanked and disabled too, leaving row
            ' one as the whole calculation.
            If (trd1 = 0 And trh1 = 0) Then
                Form29.total.Text = "/"
                Form29.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row gets "nombrechiffre x" on both operand
            ' labels; row one always qualifies because this block runs only after a snap.
            If (chiffremultiple = 1) Then
                Form29.m1.Text = nombrechiffre & " x"
                Form29.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) Then
                    Form29.m3.Text = nombrechiffre & " x"
                    Form29.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) Then
                    Form29.m5.Text = nombrechiffre & " x"
                    Form29.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '##################### triangle gauche ###############################################################################################

        If (trg1 = 0) Then
            ' Second attempt, reached only when no right-of-anchor snap happened: place
            ' triangle30_1 to the left of a placed piece, so the anchor's g side touches this
            ' piece's right side.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Target cell is anchor.Left - 30 with the same 10 px tolerance:
                                ' an anchor at Left 200, Top 100 accepts drops with Left 160 to
                                ' 180 and Top 90 to 110, snapping to Left 170, Top 100.
                                If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left - 30) <= 10 And triangle30_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 3 or 4 on the anchor's g side accepts; otherwise the
                                    ' piece returns to triangle30_2's position and the handler
                                    ' ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle30_1.Top = ctrl.Top
                                        triangle30_1.Left = ctrl.Left - 30
                                        triangle30_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next


            ' Extra contact exactly one cell to the left, through that piece's d side with colour
            ' 2 or 4, giving chiffre3d for row two against chiffre1g.
            If (trg2 = 1) Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' Contact below uses the same test as the first placement and fills chiffre4h for row
            ' three.
            If (trg2 = 1) Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same occupied-cell test as after the first placement; hitting it restores position
            ' and Enabled before leaving.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then
                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' The form mirrors the first placement with the sides swapped: row one pairs the
            ' anchor's chiffre2g with this piece's right value chiffre1d.
            If (trg2 = 1) Then

                Dim Form30 As calculseul
                Form30 = New calculseul
                Form30.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If (operation = 1) Then
                    Form30.chiffre1.Text = chiffre2g
                    Form30.chiffre2.Text = chiffre1d
                    Form30.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2g > chiffre1d) Then
                        Form30.chiffre1.Text = chiffre2g
                        Form30.chiffre2.Text = chiffre1d
                    Else
                        Form30.chiffre1.Text = chiffre1d
                        Form30.chiffre2.Text = chiffre2g
                    End If
                    Form30.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        Form30.chiffre1.Text = chiffre2g
                        Form30.chiffre2.Text = chiffre1d
                    Else
                        Form30.chiffre1.Text = chiffre1d
                        Form30.chiffre2.Text = chiffre2g
                    End If
                    Form30.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        Form30.chiffre1.Text = chiffre2g
                        Form30.chiffre2.Text = chiffre1d
                    Else
                        Form30.chiffre1.Text = chiffre1d
                        Form30.chiffre2.Text = chiffre2g
                    End If
                    Form30.signe1.Text = ":"
                End If

                ' Row two pairs the left-hand neighbour's chiffre3d with this piece's left value
                ' chiffre1g.
                If (trd2 = 1) Then

                    If (operation = 1) Then
                        Form30.chiffre3.Text = chiffre3d
                        Form30.chiffre4.Text = chiffre1g
                        Form30.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            Form30.chiffre3.Text = chiffre3d
                            Form30.chiffre4.Text = chiffre1g
                        Else
                            Form30.chiffre3.Text = chiffre1g
                            Form30.chiffre4.Text = chiffre3d
                        End If
                        Form30.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            Form30.chiffre3.Text = chiffre3d
                            Form30.chiffre4.Text = chiffre1g
                        Else
                            Form30.chiffre3.Text = chiffre1g
                            Form30.chiffre4.Text = chiffre3d
                        End If
                        Form30.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            Form30.chiffre3.Text = chiffre3d
                            Form30.chiffre4.Text = chiffre1g
                        Else
                            Form30.chiffre3.Text = chiffre1g
                            Form30.chiffre4.Text = chiffre3d
                        End If
                        Form30.signe2.Text = ":"
                    End If
                End If

                If (trh2 = 1) Then

                    If (operation = 1) Then
                        Form30.chiffre5.Text = chiffre4h
                        Form30.chiffre6.Text = chiffre1b
                        Form30.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            Form30.chiffre5.Text = chiffre4h
                            Form30.chiffre6.Text = chiffre1b
                        Else
                            Form30.chiffre5.Text = chiffre1b
                            Form30.chiffre6.Text = chiffre4h
                        End If
                        Form30.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            Form30.chiffre5.Text = chiffre4h
                            Form30.chiffre6.Text = chiffre1b
                        Else
                            Form30.chiffre5.Text = chiffre1b
                            Form30.chiffre6.Text = chiffre4h
                        End If
                        Form30.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            Form30.chiffre5.Text = chiffre4h
                            Form30.chiffre6.Text = chiffre1b
                        Else
                            Form30.chiffre5.Text = chiffre1b
                            Form30.chiffre6.Text = chiffre4h
                        End If
                        Form30.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total are blanked with "/" and disabled exactly as in the
                ' first form.
                If (trd2 = 0) Then
                    Form30.chiffre3.Text = "/"
                    Form30.chiffre4.Text = "/"
                    Form30.resultat2.Text = "/"
                    Form30.resultat2.Enabled = False
                End If
                If (trh2 = 0) Then
                    Form30.chiffre5.Text = "/"
                    Form30.chiffre6.Text = "/"
                    Form30.resultat3.Text = "/"
                    Form30.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    Form30.total.Text = "/"
                    Form30.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    Form30.m1.Text = nombrechiffre & " x"
                    Form30.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) Then
                        Form30.m3.Text = nombrechiffre & " x"
                        Form30.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) Then
                        Form30.m5.Text = nombrechiffre & " x"
                        Form30.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' ##################### triangle haut #########################################################################################################################

        If (trg1 = 0 And trg2 = 0) Then
            ' Third attempt, only when neither side placement snapped: place triangle30_1 directly
            ' above a placed piece, touching that piece's h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Top - ctrl.Top + 53 within 10 either way means the piece lies
                                ' about 53 px above the anchor. With the anchor at Top 300, Left
                                ' 120, a drop at Top 250, Left 125 gives 3 and 5, so it snaps to
                                ' Top 247, Left 120.
                                If triangle30_1.Top - ctrl.Top + 53 <= 10 And triangle30_1.Top - ctrl.Top + 53 >= -10 And triangle30_1.Left - ctrl.Left <= 10 And triangle30_1.Left - ctrl.Left >= -10 Then
                                    ' Colour 1 or 4 accepts; the h value becomes chiffre2h and is
                                    ' paired with this piece's bottom value chiffre1b in row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle30_1.Top = ctrl.Top - 53
                                        triangle30_1.Left = ctrl.Left
                                        triangle30_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After snapping above, a placed piece exactly one cell to the left is checked through
            ' its d side, colour 2 or 4, giving chiffre3d.
            If (trg3 = 1) Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' A placed piece exactly one cell to the right is checked through its g side, colour 3
            ' or 4, giving chiffre3g; this check also sets trd3.
            If (trg3 = 1) Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle30_1.Left + 30 = ctrl3.Left And triangle30_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Occupied-cell test again, so an above-anchor drop onto a taken cell is undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then
                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' Form for the above placement: row one shows the anchor's chiffre2h against chiffre1b
            ' with the usual operator rules.
            If (trg3 = 1) Then

                Dim Form31 As calculseul
                Form31 = New calculseul
                Form31.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If (operation = 1) Then
                    Form31.chiffre1.Text = chiffre2h
                    Form31.chiffre2.Text = chiffre1b
                    Form31.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2h > chiffre1b) Then
                        Form31.chiffre1.Text = chiffre2h
                        Form31.chiffre2.Text = chiffre1b
                    Else
                        Form31.chiffre1.Text = chiffre1b
                        Form31.chiffre2.Text = chiffre2h
                    End If
                    Form31.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        Form31.chiffre1.Text = chiffre2h
                        Form31.chiffre2.Text = chiffre1b
                    Else
                        Form31.chiffre1.Text = chiffre1b
                        Form31.chiffre2.Text = chiffre2h
                    End If
                    Form31.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2h > chiffre1b) Then
                        Form31.chiffre1.Text = chiffre2h
                        Form31.chiffre2.Text = chiffre1b
                    Else
                        Form31.chiffre1.Text = chiffre1b
                        Form31.chiffre2.Text = chiffre2h
                    End If
                    Form31.signe1.Text = ":"
                End If

                ' When trd3 is set, row two shows chiffre3d against chiffre1g.
                If (trd3 = 1) Then

                    If (operation = 1) Then
                        Form31.chiffre3.Text = chiffre3d
                        Form31.chiffre4.Text = chiffre1g
                        Form31.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            Form31.chiffre3.Text = chiffre3d
                            Form31.chiffre4.Text = chiffre1g
                        Else
                            Form31.chiffre3.Text = chiffre1g
                            Form31.chiffre4.Text = chiffre3d
                        End If
                        Form31.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            Form31.chiffre3.Text = chiffre3d
                            Form31.chiffre4.Text = chiffre1g
                        Else
                            Form31.chiffre3.Text = chiffre1g
                            Form31.chiffre4.Text = chiffre3d
                        End If
                        Form31.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            Form31.chiffre3.Text = chiffre3d
                            Form31.chiffre4.Text = chiffre1g
                        Else
                            Form31.chiffre3.Text = chiffre1g
                            Form31.chiffre4.Text = chiffre3d
                        End If
                        Form31.signe2.Text = ":"
                    End If
                End If

                If (trh3 = 1) Then

                    If (operation = 1) Then
                        Form31.chiffre5.Text = chiffre4h
                        Form31.chiffre6.Text = chiffre1b
                        Form31.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            Form31.chiffre5.Text = chiffre4h
                            Form31.chiffre6.Text = chiffre1b
                        Else
                            Form31.chiffre5.Text = chiffre1b
                            Form31.chiffre6.Text = chiffre4h
                        End If
                        Form31.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            Form31.chiffre5.Text = chiffre4h
                            Form31.chiffre6.Text = chiffre1b
                        Else
                            Form31.chiffre5.Text = chiffre1b
                            Form31.chiffre6.Text = chiffre4h
                        End If
                        Form31.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            Form31.chiffre5.Text = chiffre4h
                            Form31.chiffre6.Text = chiffre1b
                        Else
                            Form31.chiffre5.Text = chiffre1b
                            Form31.chiffre6.Text = chiffre4h
                        End If
                        Form31.signe3.Text = ":"
                    End If
                End If

                If (trd3 = 0) Then
                    Form31.chiffre3.Text = "/"
                    Form31.chiffre4.Text = "/"
                    Form31.resultat2.Text = "/"
                    Form31.resultat2.Enabled = False
                End If
                If (trh3 = 0) Then
                    Form31.chiffre5.Text = "/"
                    Form31.chiffre6.Text = "/"
                    Form31.resultat3.Text = "/"
                    Form31.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) Then
                    Form31.total.Text = "/"
                    Form31.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    Form31.m1.Text = nombrechiffre & " x"
                    Form31.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) Then
                        Form31.m3.Text = nombrechiffre & " x"
                        Form31.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) Then
                        Form31.m5.Text = nombrechiffre & " x"
                        Form31.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Every snap that reached this point passed all rejection paths, so one more placed piece
        ' is counted and shown in compteur.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within reach in any attempt: the piece goes back to triangle30_2's
        ' position and, never having been disabled, stays enabled.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle30_1.Top = triangle30_2.Top
            triangle30_1.Left = triangle30_2.Left


        End If


    End Sub

End Class
