' Handles a mouse release on a piece: it snaps the piece against a piece already placed, checks
' the couleur codes of the touching sides, and opens a calculseul window whose operands are the
' values on those sides. A control counts as placed when it is disabled and named
' "triangle<n>_<k>". Side keys are built into couleur1 and chiffre; couleur_triangle and chiffrage
' are then called, and couleur, chiffred, chiffreg and chiffreh are read back, so these shared
' fields carry data between the steps. Three attempts are tried in order and each runs only if the
' earlier ones failed: to the right of a placed piece, to its left, then above it. A rejected drop
' puts triangle36_1 where triangle36_2 sits.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any button other than 2 reaches the placement logic. Button 1 also clears the shared
    ''' _mouseDown flag before placement starts.
    ''' </summary>
    Private Sub triangle36_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_1.MouseUpEvent
        ' The right button only swaps which of the pair is visible. The placement logic below does
        ' not run for triangle36_1.
        If e.button = 2 Then
            triangle36_1.Visible = False
            triangle36_2.Visible = True
            ' BringToFront keeps the newly shown twin from being drawn under other controls in the
            ' panel.
            triangle36_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for attempts 1, 2 and 3, whether an anchor (g), a side neighbour
        ' (d) and a lower neighbour (h) were found. They are cleared on every release so that an
        ' earlier drop cannot decide which rows the windows below show.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own side values. In the calculation windows, chiffre1g is paired
        ' with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1b with a
        ' neighbour's h value.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 6

        ' Attempt 1 looks for a placed piece this one can sit to the right of. Only names with
        ' first index 1 to 61 and an even second index (_2, _4, _6) are tried, so no other control
        ' can serve as an anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is found by walking every control in Panel1. That makes 61 x
                ' 3 full passes per scan, so the cost grows with the number of controls on the
                ' panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The anchor must also sit higher
                        ' than socle1's top by more than one piece height, taken from
                        ' triangle1_1.Height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle12_4 couleur1 becomes "coul12_4d". couleur_triangle is
                            ' called next and couleur is read afterwards, so couleur1 must be set
                            ' first.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is the snap window: the tops must differ by at most 10 px, and
                            ' this piece's left must be within 10 px of anchor.Left + 30. Example:
                            ' with the anchor at Left 100, Top 200, a drop at Left 137, Top 195
                            ' passes (137 - 130 = 7, 195 - 200 = -5), but a drop at Left 141
                            ' fails.
                            If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left + 30) <= 10 And triangle36_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Couleur 1 or 4 is accepted on this side. A mismatch inside the
                                ' snap window ends the whole handler at once, even if a later
                                ' anchor in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is set to the same key before chiffrage is called,
                                    ' and chiffred is copied right after into chiffre2d. The copy
                                    ' keeps the value before a later call reuses the shared field.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves exactly onto the spot, so the exact-equality
                                    ' tests in the neighbour scans below can match. Disabling it
                                    ' makes scans like these treat it as placed.
                                    triangle36_1.Top = ctrl.Top
                                    triangle36_1.Left = ctrl.Left + 30
                                    triangle36_1.Enabled = False
                                    ' The scan keeps going after a match, so another anchor that
                                    ' is also within the window would move the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle36_2's current
                                    ' position, and nothing else in this handler runs.
                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This checks for a right-hand neighbour of the piece just placed. It looks for a placed
        ' even-indexed piece exactly 30 px further right with the same top, and no tolerance is
        ' needed because the piece was snapped above.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix g selects the neighbour's other side key, for example
                                ' "coul7_2g" for triangle7_2.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle36_1.Left + 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                    ' Couleur 3 or 4 is accepted here. Any other value re-enables
                                    ' the already snapped piece and sends it back, which undoes
                                    ' the placement made by the first scan.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of the second
                                        ' calculation row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        triangle36_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks for a neighbour below: a placed piece exactly 53 px lower with the same left
        ' edge. The code uses 53 px as the vertical offset between stacked pieces, just as it uses
        ' 30 px horizontally.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                    ' Couleur 2 or 4 is accepted for the h side. A mismatch undoes
                                    ' the placement in the same way as the side check.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is the neighbour operand of the third
                                        ' calculation row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        triangle36_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs whatever attempt 1 found. If a placed piece with an odd second
        ' index (_1, _3, _5) has exactly the same top and left, the drop is undone. The name test
        ' leaves out triangle36_1 itself, which is disabled once snapped and would otherwise
        ' always match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
                                ' Enabled is set both before and after the move. Either way, the
                                ' piece ends up enabled and at triangle36_2's position.
                                triangle36_1.Enabled = True
                                triangle36_1.Top = triangle36_2.Top
                                triangle36_1.Left = triangle36_2.Left
                                triangle36_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt 1 succeeded, so a calculseul window is opened. Row one always pairs the anchor's
        ' d value with chiffre1g. Rows two and three are filled only if their neighbour was found.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()

            ' operation selects the sign. Value 1 keeps a fixed order, and 2 and 4 put the larger
            ' value first, so a subtraction or division never starts with the smaller operand.
            ' Value 3 picks the order at random.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 5 with chiffre1g 3 shows 5 - 3, while chiffre2d 2 shows 3 -
                ' 2. Equal values take the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's range [0,
                ' 1) onto 1 or 2: Rnd 0.4 gives Int(1.8) = 1, and Rnd 0.7 gives Int(2.4) = 2.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same rule as subtraction: the larger value is written
                ' first, before the ":" sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If


            ' The second row pairs the right neighbour's g value with this piece's chiffre1d,
            ' under the same ordering rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The order is drawn again for this row, so each multiplication row can have
                    ' its operands in a different order.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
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


            ' The third row pairs the lower neighbour's h value with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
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

            ' A missing side neighbour fills its row with "/" and disables its answer field, so
            ' that row cannot be answered.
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
            ' When only row one is present, the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a present row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 gives "10 x". Rows blanked above get
            ' no prefix.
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


        ' Attempt 2 runs only when no anchor on the left was found. It looks for a placed piece
        ' that this one can sit to the left of: its left within 10 px of anchor.Left - 30 and its
        ' top within 10 px of the anchor's top.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's g key is read here, since that is the side this
                                ' piece touches.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives a target of 70. A drop at
                                ' Left 62 passes (62 - 70 = -8), but one at Left 58 fails (-12).
                                If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left - 30) <= 10 And triangle36_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Couleur 3 or 4 is accepted. Any other value inside the
                                    ' window rejects the drop at once, as in attempt 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor operand of row one in the second
                                        ' window.
                                        chiffre2g = chiffreg
                                        triangle36_1.Top = ctrl.Top
                                        triangle36_1.Left = ctrl.Left - 30
                                        triangle36_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks for a left-hand neighbour: a placed piece exactly 30 px further left at
            ' the same top, tested on its d key with couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second row, where it is paired
                                            ' with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here re-enables the snapped piece and
                                            ' sends it back, so the placement does not stay
                                            ' half-made.
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This lower-neighbour check works like the one in attempt 1 and fills chiffre4h and
            ' trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as after attempt 1. Because it sits inside the
            ' attempt 2 branch, it runs only when attempt 1 found nothing.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
                                    triangle36_1.Enabled = True
                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    triangle36_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second window pairs chiffre2g with chiffre1d in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4h with chiffre1b in row three.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()

                ' It uses the same sign and ordering rules as the first window.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row two is filled only when a left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                ' Row three is filled only when a neighbour below matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Rows with no neighbour are blanked with "/" and their answer fields disabled, as
                ' in the first window.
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
                ' When both extra rows are missing, the total field is blanked and disabled too.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The nombrechiffre prefix is applied as in the first window, only to rows that
                ' are present.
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
        ' Attempt 3 runs only when neither side attempt matched. It places this piece directly
        ' above a placed piece. The test works out to this piece's top being within 10 px of
        ' anchor.Top - 53 and its left within 10 px of the anchor's left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's h key is used, because that side faces this piece.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: with an anchor at Top 300, Left 120, a drop at Top 250,
                                ' Left 125 gives 250 - 300 + 53 = 3 and 125 - 120 = 5. Both are
                                ' inside the window, and the piece snaps to Top 247, Left 120.
                                If triangle36_1.Top - ctrl.Top + 53 <= 10 And triangle36_1.Top - ctrl.Top + 53 >= -10 And triangle36_1.Left - ctrl.Left <= 10 And triangle36_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row one of the
                                        ' third window.
                                        chiffre2h = chiffreh
                                        triangle36_1.Top = ctrl.Top - 53
                                        triangle36_1.Left = ctrl.Left
                                        triangle36_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next




            ' The piece placed above now gets its side neighbours checked. The left one is tested
            ' on its d key with couleur 1 or 4, and its value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand side neighbour is tested on its g key with couleur 3 or 4, and its
            ' value goes into chiffre3g. It sets the same trd3 flag as the left one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle36_1.Left + 30 = ctrl3.Left And triangle36_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check works like the earlier ones and runs only inside attempt 3's
            ' branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
                                    triangle36_1.Enabled = True
                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    triangle36_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The third window pairs chiffre2h with chiffre1b in row one.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row two reads chiffre3d against chiffre1g, under the same ordering rules for
                ' each operation.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Row three is filled only when trh3 is 1, pairing chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Missing rows are blanked and their answer fields disabled, as in the other
                ' windows.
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
                ' The nombrechiffre prefix is applied only to the rows that are present.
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
        ' Each successful attempt counts as one placement, and the running count is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt snapped the piece, it returns to triangle36_2's position. Rejections
        ' that exited earlier have already done this.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
        End If


    End Sub
End Class
