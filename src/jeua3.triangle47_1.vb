' Snaps the dragged piece triangle47_1 onto the board in Panel1 when the mouse button is released.
' It then checks that the piece's edges meet compatible neighbours and opens a calculseul form
' with one arithmetic exercise for each edge that touches. Three ways of anchoring are tried in
' turn: next to a placed piece on its left, next to one on its right, then above one; each later
' way runs only if no earlier one matched. Every neighbour test goes through shared fields:
' couleur1 names an edge before couleur_triangle is called and couleur is tested right after, and
' chiffre names an edge before chiffrage, with the edge's number read back from chiffred, chiffreg
' or chiffreh. A rejected drop sends the piece back to where triangle47_2 sits and leaves the
' handler; an accepted one increases the placed-piece counter.
Imports System.Math


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse release over triangle47_1. The flags and edge numbers it writes are not
    ''' declared here, so values left from an earlier drop remain until they are overwritten.
    ''' </summary>
    Private Sub triangle47_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_1.MouseUpEvent
        ' Button 2 swaps in triangle47_2. The handler leaves here, so the placement checks below do
        ' not run.
        If e.button = 2 Then
            triangle47_1.Visible = False
            triangle47_2.Visible = True
            triangle47_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2 falls through to the placement
        ' checks below.
        If e.button = 1 Then
            _mouseDown = False


        End If

        ' The nine flags are cleared on every call. trg1, trg2 and trg3 mark which anchoring mode
        ' succeeded, and the matching trd and trh flags mark extra edges that also matched. Stale
        ' values would fill the wrong rows of the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own three edges. chiffre1g is paired with a left
        ' neighbour's edge tagged d, chiffre1d with a right neighbour's edge tagged g, and
        ' chiffre1b with the edge tagged h of a piece directly below.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7


        ' Mode 1 visits the names triangle1_2 to triangle61_6, with even suffixes only. For each
        ' name it walks all of Panel1.Controls to find the control, which means 183 names times
        ' the number of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Candidates must already be placed (Enabled False) and stand higher than
                        ' socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the suffix. For triangle12_4 it yields "12_4", so couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every candidate, before the distance test,
                            ' so couleur always reflects the last candidate examined.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels, either way, of the slot 30 pixels
                            ' right of the candidate at the same height. Example: a candidate at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 give offsets 7 and
                            ' -5, both inside ±10, so the piece snaps to Left 130, Top 200.
                            If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left + 30) <= 10 And triangle47_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Couleur values 1 to 4 accept this edge; any other value rejects
                                ' the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    'chiffre 1 triangle gauche triangle1_1
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The number of the edge named in chiffre is read from
                                    ' chiffred and kept as chiffre2d, the first operand of
                                    ' exercise row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact snapping matters because the later neighbour and
                                    ' overlap tests compare positions with "=", not a tolerance.
                                    ' Disabling the piece marks it as placed, the same test
                                    ' applied to other pieces.
                                    triangle47_1.Top = ctrl.Top
                                    triangle47_1.Left = ctrl.Left + 30
                                    triangle47_1.Enabled = False
                                    ' If a later candidate also matches, it snaps the piece again
                                    ' and overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A wrong edge returns the piece to triangle47_2's position
                                    ' and leaves the handler, so no form opens and the counter is
                                    ' unchanged.
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left

                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next ctrl
            Next b

        Next a

        ' With an anchor found, looks for a placed even-suffix piece exactly 30 pixels to the
        ' right at the same Top. Its edge tagged g must have couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality can only succeed because the anchor step snapped
                                ' the piece to whole coordinates.
                                If triangle47_1.Left + 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here must also set Enabled back to True,
                                        ' because the anchor step disabled the piece.
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True

                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Looks for the piece directly below: its Top must be exactly 53 pixels greater and its
        ' Left equal. For a piece at Top 200 the neighbour must sit at Top 253. Its edge tagged h
        ' needs couleur 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes the first operand of row 3, paired
                                        ' with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' Overlap guard over the odd suffixes 1, 3 and 5. If another placed piece already sits at
        ' exactly this Top and Left, the drop is undone. The name test excludes triangle47_1
        ' itself, which has an odd suffix and is now disabled at that very spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                triangle47_1.Enabled = True
                                triangle47_1.Top = triangle47_2.Top
                                triangle47_1.Left = triangle47_2.Left
                                triangle47_1.Enabled = True

                                ' Leaving here skips the form and the counter even when edges
                                ' matched earlier.
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then
            ' A new calculseul form is created on every accepted drop. Show is modeless, so the
            ' handler goes on and fills the form's boxes after it appears.
            Dim _calculseul As New calculseul
            _calculseul.Show()

            ' operation picks the sign: 1 adds in fixed order, 2 subtracts, 3 multiplies in random
            ' order, 4 divides. Any other value writes nothing to row 1.
            If (operation = 1) Then
                _calculseul.chiffre1.Text = chiffre2d
                _calculseul.chiffre2.Text = chiffre1g
                _calculseul.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' The operand that compares greater goes first. With chiffre2d 5 and chiffre1g 2
                ' the row reads 5 - 2; with chiffre2d 1 it reads 2 - 1.
                If (chiffre2d > chiffre1g) Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g
                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d
                End If
                _calculseul.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Randomize reseeds from the system timer. Rnd lies in [0,1), so Int(2*Rnd + 1) is
                ' 1 or 2 with even odds, and that choice sets which operand is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g
                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d
                End If
                _calculseul.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same greater-first ordering as subtraction. When both values
                ' are equal, the else branch puts chiffre1g first, which reads the same.
                If (chiffre2d > chiffre1g) Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g
                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d
                End If
                _calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched, using the same operation
            ' rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If (operation = 1) Then
                    _calculseul.chiffre3.Text = chiffre3g
                    _calculseul.chiffre4.Text = chiffre1d
                    _calculseul.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d
                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g
                    End If
                    _calculseul.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d
                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g
                    End If
                    _calculseul.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d
                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g
                    End If
                    _calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the piece below matched, pairing chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If (operation = 1) Then
                    _calculseul.chiffre5.Text = chiffre4h
                    _calculseul.chiffre6.Text = chiffre1b
                    _calculseul.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4h > chiffre1b) Then
                        _calculseul.chiffre5.Text = chiffre4h
                        _calculseul.chiffre6.Text = chiffre1b
                    Else
                        _calculseul.chiffre5.Text = chiffre1b
                        _calculseul.chiffre6.Text = chiffre4h
                    End If
                    _calculseul.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre5.Text = chiffre4h
                        _calculseul.chiffre6.Text = chiffre1b
                    Else
                        _calculseul.chiffre5.Text = chiffre1b
                        _calculseul.chiffre6.Text = chiffre4h
                    End If
                    _calculseul.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4h > chiffre1b) Then
                        _calculseul.chiffre5.Text = chiffre4h
                        _calculseul.chiffre6.Text = chiffre1b
                    Else
                        _calculseul.chiffre5.Text = chiffre1b
                        _calculseul.chiffre6.Text = chiffre4h
                    End If
                    _calculseul.signe3.Text = ":"
                End If

            End If



            ' A row without a neighbour shows "/" for both operands and its result, and its result
            ' box is disabled so it takes no answer.
            If trd1 = 0 Then
                _calculseul.chiffre3.Text = "/"
                _calculseul.chiffre4.Text = "/"
                _calculseul.resultat2.Text = "/"
                _calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                _calculseul.chiffre5.Text = "/"
                _calculseul.chiffre6.Text = "/"
                _calculseul.resultat3.Text = "/"
                _calculseul.resultat3.Enabled = False
            End If


            ' When only row 1 exists, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                _calculseul.total.Text = "/"
                _calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row get nombrechiffre
            ' followed by " x". Labels of blanked rows are left untouched.
            If chiffremultiple = 1 Then

                _calculseul.m1.Text = nombrechiffre & " x"
                _calculseul.m2.Text = nombrechiffre & " x"

                ' m3 and m4 belong to row 2, so they are labelled only when that row holds an
                ' exercise.
                If trd1 = 1 Then


                    _calculseul.m3.Text = nombrechiffre & " x"
                    _calculseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    _calculseul.m5.Text = nombrechiffre & " x"
                    _calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Mode 2 runs only if mode 1 found no anchor. The piece is dropped to the left of a placed
        ' piece, near the slot 30 pixels left of it, and that piece's edge tagged g must have
        ' couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 160, Top 80 and a drop at Left 125,
                                ' Top 88 give 125 - 130 = -5 and 88 - 80 = 8, both inside ±10, so
                                ' the piece snaps to Left 130, Top 80.
                                If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left - 30) <= 10 And triangle47_1.Left - (ctrl.Left - 30) >= -10 Then
                                    'chiffre 2 triangle gauche triangle1_1
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of row 1 in this
                                        ' mode, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle47_1.Top = ctrl.Top
                                        triangle47_1.Left = ctrl.Left - 30
                                        triangle47_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl
                Next b


            Next a
            ' Mode 2's second neighbour is a placed piece exactly 30 pixels to the left at the
            ' same Top. Its edge tagged d accepts couleur 1 to 4, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'chiffre 3 triangle droit triangle 1_2
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            ' Enabled is restored because the mode 2 anchor step
                                            ' disabled the piece.
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' The piece below follows the same rule as in mode 1 (Top + 53, couleur 1 or 4). It
            ' also writes chiffre4h, and trh2 records the match.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap guard as in mode 1. It runs even when trg2 is 0, so a drop exactly onto
            ' a placed odd-suffix piece is undone here too.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' In the mode 2 form, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b. Signs and ordering follow
            ' operation as in mode 1.
            If trg2 = 1 Then
                Dim _calculseul As New calculseul
                _calculseul.Show()

                If (operation = 1) Then
                    _calculseul.chiffre1.Text = chiffre2g
                    _calculseul.chiffre2.Text = chiffre1d
                    _calculseul.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' Example: with chiffre2g 4 and chiffre1d 3 the row reads 4 - 3; with
                    ' chiffre2g 1 it reads 3 - 1.
                    If (chiffre2g > chiffre1d) Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d
                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g
                    End If
                    _calculseul.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    ' Multiplication again shows the operands in a random order, chosen as 1 or 2
                    ' the same way as in mode 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d
                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g
                    End If
                    _calculseul.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d
                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g
                    End If
                    _calculseul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched in mode 2.
                If trd2 = 1 Then
                    If (operation = 1) Then
                        _calculseul.chiffre3.Text = chiffre3d
                        _calculseul.chiffre4.Text = chiffre1g
                        _calculseul.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the piece below matched in mode 2.
                If trh2 = 1 Then
                    If (operation = 1) Then
                        _calculseul.chiffre5.Text = chiffre4h
                        _calculseul.chiffre6.Text = chiffre1b
                        _calculseul.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour are blanked and locked, as in mode 1.
                If trd2 = 0 Then
                    _calculseul.chiffre3.Text = "/"
                    _calculseul.chiffre4.Text = "/"
                    _calculseul.resultat2.Text = "/"
                    _calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    _calculseul.chiffre5.Text = "/"
                    _calculseul.chiffre6.Text = "/"
                    _calculseul.resultat3.Text = "/"
                    _calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    _calculseul.total.Text = "/"
                    _calculseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in mode 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    _calculseul.m1.Text = nombrechiffre & " x"
                    _calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then


                        _calculseul.m3.Text = nombrechiffre & " x"
                        _calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        _calculseul.m5.Text = nombrechiffre & " x"
                        _calculseul.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If

        ' Mode 3 runs only if neither side mode matched. The piece is dropped above a placed
        ' piece: its Top must be within 10 pixels of that piece's Top minus 53, and its Left
        ' within 10 pixels of the same Left. The lower piece's edge tagged h needs couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a candidate at Top 200, Left 90 and a drop at Top 150,
                                ' Left 95 give 150 - 200 + 53 = 3 and 95 - 90 = 5, both inside
                                ' ±10, so the piece snaps to Top 147, Left 90.
                                If triangle47_1.Top - ctrl.Top + 53 <= 10 And triangle47_1.Top - ctrl.Top + 53 >= -10 And triangle47_1.Left - ctrl.Left <= 10 And triangle47_1.Left - ctrl.Left >= -10 Then
                                    'chiffre 2 triangle gauche triangle4_2
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first operand of row 1, paired
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle47_1.Top = ctrl.Top - 53
                                        triangle47_1.Left = ctrl.Left
                                        triangle47_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Neighbour exactly 30 pixels to the left at the same Top: its edge tagged d, with
            ' couleur 1 to 4, gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'chiffre 3 triangle droit triangle 4_3
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' Neighbour exactly 30 pixels to the right: its edge tagged g, with couleur 2 or 4,
            ' gives chiffre3g. It sets the same trd3 flag as the left-hand test.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_1.Left + 30 = ctrl3.Left And triangle47_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chiffre 4 triangle du milieu 4_3
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else

                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap guard again, using exact Top and Left equality against placed odd-suffix
            ' pieces other than triangle47_1.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' In the mode 3 form, row 1 pairs chiffre2h with chiffre1b. Row 2, when trd3 is set,
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim _calculseul As New calculseul
                _calculseul.Show()

                If (operation = 1) Then
                    _calculseul.chiffre1.Text = chiffre2h
                    _calculseul.chiffre2.Text = chiffre1b
                    _calculseul.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' Subtraction puts the greater value first. With chiffre2h 9 and chiffre1b 7
                    ' the row reads 9 - 7.
                    If (chiffre2h > chiffre1b) Then
                        _calculseul.chiffre1.Text = chiffre2h
                        _calculseul.chiffre2.Text = chiffre1b
                    Else
                        _calculseul.chiffre1.Text = chiffre1b
                        _calculseul.chiffre2.Text = chiffre2h
                    End If
                    _calculseul.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre1.Text = chiffre2h
                        _calculseul.chiffre2.Text = chiffre1b
                    Else
                        _calculseul.chiffre1.Text = chiffre1b
                        _calculseul.chiffre2.Text = chiffre2h
                    End If
                    _calculseul.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2h > chiffre1b) Then
                        _calculseul.chiffre1.Text = chiffre2h
                        _calculseul.chiffre2.Text = chiffre1b
                    Else
                        _calculseul.chiffre1.Text = chiffre1b
                        _calculseul.chiffre2.Text = chiffre2h
                    End If
                    _calculseul.signe1.Text = ":"
                End If

                ' trd3 is set by either side neighbour, and this row always uses chiffre3d.
                If trd3 = 1 Then
                    If (operation = 1) Then
                        _calculseul.chiffre3.Text = chiffre3d
                        _calculseul.chiffre4.Text = chiffre1g
                        _calculseul.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g
                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d
                        End If
                        _calculseul.signe2.Text = ":"
                    End If
                End If

                ' No path in this handler sets trh3 to 1, so it keeps the 0 from the top and row 3
                ' is blanked below.
                If trh3 = 1 Then
                    If (operation = 1) Then
                        _calculseul.chiffre5.Text = chiffre4h
                        _calculseul.chiffre6.Text = chiffre1b
                        _calculseul.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            _calculseul.chiffre5.Text = chiffre4h
                            _calculseul.chiffre6.Text = chiffre1b
                        Else
                            _calculseul.chiffre5.Text = chiffre1b
                            _calculseul.chiffre6.Text = chiffre4h
                        End If
                        _calculseul.signe3.Text = ":"
                    End If
                End If
                ' Blanks and locks row 2 when no side neighbour matched in mode 3.
                If trd3 = 0 Then
                    _calculseul.chiffre3.Text = "/"
                    _calculseul.chiffre4.Text = "/"
                    _calculseul.resultat2.Text = "/"
                    _calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    _calculseul.chiffre5.Text = "/"
                    _calculseul.chiffre6.Text = "/"
                    _calculseul.resultat3.Text = "/"
                    _calculseul.resultat3.Enabled = False

                End If
                ' With only row 1 filled, the total box is blanked and disabled.
                If trd3 = 0 And trh3 = 0 Then
                    _calculseul.total.Text = "/"
                    _calculseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the other modes, keyed on trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    _calculseul.m1.Text = nombrechiffre & " x"
                    _calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then


                        _calculseul.m3.Text = nombrechiffre & " x"
                        _calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        _calculseul.m5.Text = nombrechiffre & " x"
                        _calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If


        ' Any accepted anchor, in any mode, adds one to compteurtriangle and shows it in compteur.
        ' Drops undone by an Exit Sub above never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

        ' With no anchor at all, the piece goes back to triangle47_2's position, the same spot
        ' every rejection uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_1.Top = triangle47_2.Top
            triangle47_1.Left = triangle47_2.Left
        End If

    End Sub

End Class
