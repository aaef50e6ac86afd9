' Handles the release of the draggable triangle36_3 piece on Panel1. A right release swaps it for
' triangle36_4, while any other release tries to snap it beside or on top of a piece already
' placed there. Placement is tried in a fixed order: first to the right of an anchor piece, then
' to its left, then above it. Each try that succeeds also checks the piece's other neighbours,
' matching edges by setting couleur1 or chiffre before calling couleur_triangle or chiffrage and
' reading couleur or chiffreg, chiffred and chiffreh afterwards. A colour mismatch, or an exact
' overlap with a placed odd-numbered piece, sends the piece back to triangle36_2's position and
' ends the handler. After a snap, a new calculseul form is shown with one arithmetic row per
' touching edge, laid out by the shared operation value, and the shared compteurtriangle count
' goes up by one.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button uses 1 for the left and 2 for the right button, as tested below; a release with any
    ''' other button skips both branches and still runs the placement logic.
    ''' </summary>
    Private Sub triangle36_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_3.MouseUpEvent
        ' The right button swaps this piece for triangle36_4 wherever triangle36_4 already is,
        ' without moving it. The rest of the handler does not run after a right release.
        If e.button = 2 Then
            ' Hiding this piece before showing its replacement, then calling BringToFront, puts
            ' triangle36_4 on top of any overlapping control in Panel1's z-order, so it is drawn
            ' above them.
            triangle36_3.Visible = False
            triangle36_4.Visible = True
            triangle36_4.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            ' Only the left button clears the shared _mouseDown flag; the placement logic below
            ' runs for every release that is not a right release.
            _mouseDown = False
        End If

        ' Each release starts with all nine placement flags cleared. trg1, trg2 and trg3 record
        ' which snap mode succeeded (right of, left of, or above an anchor). trd1, trd2 and trd3
        ' record a side neighbour, and trh1 and trh2 record a neighbour below. Stale values from
        ' an earlier release would otherwise add rows to the result form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three edge digits of this piece itself. The pairings below show chiffre1g
        ' facing a piece on its left, chiffre1d facing a piece on its right, and chiffre1b facing
        ' a piece directly below it.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 6

        ' First attempt: find a placed piece (Enabled = False) that this piece was dropped just to
        ' the right of. Only names ending in _2, _4 or _6 with indexes 1 to 61 are scanned, and
        ' each name is matched by a full pass over Panel1.Controls, so one scan makes 183 passes
        ' over the control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only pieces whose Top lies more than one triangle1_1 height above
                        ' socle1's Top count as anchors. For example, with socle1.Top = 500 and a
                        ' height of 53, ctrl.Top must be less than 447. The later neighbour scans
                        ' do not apply this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives couleur1 = "coul12_4d". The d
                            ' suffix selects the anchor's right edge. couleur_triangle is called
                            ' with couleur1 set, and its outcome is read from couleur just below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 pixels on each axis around the spot 30 pixels
                            ' right of the anchor. Example: with the anchor at Left 200, Top 100
                            ' and this piece released at Left 236, Top 95, the offsets are 6 and
                            ' -5, both inside the window, so the piece snaps to Left 230, Top 100.
                            If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left + 30) <= 10 And triangle36_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' A couleur of 2 or 4 accepts the anchor's right edge; any other
                                ' value rejects the drop. The loop does not stop after a match, so
                                ' a later anchor in scan order can still move or reject the piece.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1. chiffrage is called
                                    ' with it, and the digit is read back from chiffred and kept
                                    ' as chiffre2d, the anchor's operand in row one of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle36_3.Top = ctrl.Top
                                    triangle36_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' scans look for on other pieces. This is why the overlap scan
                                    ' further down has to exclude triangle36_3 by name.
                                    triangle36_3.Enabled = False
                                    trg1 = 1


                                Else
                                    ' On a rejected drop the piece returns to triangle36_2's
                                    ' position and the handler ends, so no form is shown and the
                                    ' counter is left unchanged.
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next

        Next
        ' With the piece snapped right of an anchor, look for a placed piece exactly 30 pixels
        ' further right at the same Top. Exact equality, not a ±10 window, is used here, so only a
        ' neighbour sitting exactly on that spot counts.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g suffix selects that neighbour's left edge, which faces
                                ' this piece's right edge (chiffre1d).
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle36_3.Left + 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then


                                    ' A couleur of 1 or 4 accepts a left edge, mirroring the
                                    ' 2-or-4 test used for right edges; the neighbour's digit goes
                                    ' to chiffre3g for row two.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"


                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' This mismatch happens after the snap has disabled the
                                        ' piece, so besides moving it back, Enabled is set again
                                        ' so the piece accepts mouse input once more.
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True

                                        Exit Sub



                                    End If
                                End If

                            End If

                        End If


                    Next


                Next

            Next

        End If

        ' Next comes the piece directly below: a placed piece whose Top is exactly 53 pixels
        ' greater and whose Left is equal. Its h edge must give couleur 3 or 4, and its digit is
        ' kept in chiffre4h for row three.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, after a snap to Top 100, Left 230, only a placed
                                ' piece at Top 153, Left 230 qualifies.
                                If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"


                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left

                                        triangle36_3.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next


                Next

            Next

        End If

        ' Overlap guard: reject the drop if a placed piece with an odd suffix (_1, _3 or _5) sits
        ' at exactly the same Top and Left. This runs even when no snap happened. triangle36_3 is
        ' excluded because it matches this name pattern and is disabled after a snap, so it would
        ' otherwise reject itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_3" Then

                                ' However the guard is reached, the piece leaves it enabled and
                                ' back at triangle36_2's position.
                                triangle36_3.Enabled = True

                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If


                Next

            Next

        Next

        ' A result form is built only for a right-of-anchor snap. Each release creates a new
        ' calculseul instance, and Show opens it modelessly, so the handler goes on filling its
        ' fields after the call.
        If trg1 = 1 Then

            Dim calculseul2 As New calculseul
            calculseul2.Show()

            ' operation selects the operator used on every row. A value of 1 means addition, with
            ' the anchor's digit first.
            If operation = 1 Then

                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger operand is written first. For example, chiffre2d = 2
                ' and chiffre1g = 6 gives 6 - 2 instead of 2 - 6.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int yields 1
                ' or 2 with equal chance. That choice decides which digit comes first in the
                ' product. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division follows the same ordering as subtraction, with the larger digit as the
                ' dividend.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"

            End If

            ' Row two pairs the right neighbour's left digit chiffre3g with this piece's right
            ' digit chiffre1d, using the same operator rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If

                    calculseul2.signe2.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If

                    calculseul2.signe2.Text = ":"

                End If

            End If


            ' Row three pairs the digit of the piece below, chiffre4h, with this piece's bottom
            ' digit chiffre1b.
            If trh1 = 1 Then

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
                    mul = Int((2 * Rnd()) + 1)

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

            ' A row with no touching neighbour is shown as "/", and its answer box is disabled.
            ' When both optional rows are missing, the total box is disabled too, leaving only row
            ' one to answer.
            If trd1 = 0 Then

                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"

                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"

                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False

            End If

            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 10 gives "10 x". Labels of missing
            ' rows are not written.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If

            End If



        End If


        ' Second attempt, made only when the right-of-anchor snap did not happen: look for an
        ' anchor that this piece was dropped just to the left of. The anchor's left edge (g) must
        ' give couleur 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with the anchor at Left 200, Top 100, a release at
                                ' Left 165, Top 108 gives offsets -5 and 8, so the piece snaps to
                                ' Left 170, Top 100.
                                If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left - 30) <= 10 And triangle36_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        ' The anchor's left digit becomes chiffre2g, which row one
                                        ' pairs with this piece's right digit chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle36_3.Top = ctrl.Top
                                        triangle36_3.Left = ctrl.Left - 30
                                        triangle36_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

            'pour les triangle des chiffres 1  qui sont a droite en cour de manip
            If trg2 = 1 Then

                ' With this piece now left of the anchor, its other side neighbour must sit
                ' exactly 30 pixels further left. That neighbour's right edge (d, couleur 2 or 4)
                ' faces this piece's left edge, and its digit goes to chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"


                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else


                                            ' As in the first attempt, a late mismatch undoes the
                                            ' snap and restores Enabled before leaving.
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left

                                            triangle36_3.Enabled = True

                                            Exit Sub



                                        End If
                                    End If

                                End If

                            End If


                        Next


                    Next

                Next

            End If


            ' The piece below is checked exactly as in the first attempt, setting trh2 and reusing
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"


                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' This is the same overlap guard as in the first attempt, repeated so that a
            ' left-of-anchor snap onto an occupied spot is undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_3" Then

                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top

                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If


                    Next

                Next

            Next


            ' Form layout for the left-of-anchor case: row one pairs the anchor's chiffre2g with
            ' this piece's chiffre1d. Row two pairs the left neighbour's chiffre3d with chiffre1g,
            ' and row three pairs chiffre4h with chiffre1b. The operator rules are the same as in
            ' the first case.
            If trg2 = 1 Then


                Dim calculseul2 As New calculseul
                calculseul2.Show()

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
                    mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' The placeholder rules are the same as before, driven here by trd2 and trh2.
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


        'rechercghe de l addition en double sur trois triangles

        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, made only when neither side snap happened: this piece is dropped on
            ' top of an anchor. The test amounts to this Top ≈ anchor Top - 53 within ±10, and
            ' Left within ±10. For example, an anchor at Top 300, Left 200 accepts a release at
            ' Top 250, Left 204, and the piece snaps to Top 247, Left 200. The anchor's h edge
            ' must give couleur 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle36_3.Top - ctrl.Top + 53 <= 10 And triangle36_3.Top - ctrl.Top + 53 >= -10 And triangle36_3.Left - ctrl.Left <= 10 And triangle36_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' The anchor's digit on that edge is kept as chiffre2h,
                                        ' and row one later pairs it with this piece's bottom
                                        ' digit chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle36_3.Top = ctrl.Top - 53
                                        triangle36_3.Left = ctrl.Left
                                        triangle36_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next


            '1 le chiffre de droite

            If trg3 = 1 Then

                ' The left-neighbour test here is the same as in the second attempt and stores
                ' chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"


                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else


                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left

                                            triangle36_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If


                        Next


                    Next

                Next

            End If

            ' A right neighbour (exactly 30 pixels right, g edge, couleur 1 or 4) also sets trd3,
            ' but it stores its digit in chiffre3g, while row two of this case's form reads
            ' chiffre3d.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_3.Left + 30 = ctrl3.Left And triangle36_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"


                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else


                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True

                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If


                        Next


                    Next

                Next

            End If

            ' The overlap guard runs a third time, here for the above-anchor snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_3" Then

                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top

                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If


                    Next

                Next

            Next


            ' Form for the above-anchor case: row one pairs chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g whenever trd3 is set.
            If trg3 = 1 Then


                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2h
                    calculseul2.chiffre2.Text = chiffre1b
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = ":"

                End If

                If trd3 = 1 Then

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row three follows the same operator rules as the other cases and is filled only
                ' when trh3 is 1.
                If trh3 = 1 Then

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Missing rows get the same placeholders as in the other two cases.
                If trd3 = 0 Then

                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"

                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"

                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' A successful snap counts once, however many neighbour rows it produced, and the running
        ' total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A release that snapped nowhere ends with the piece back at triangle36_2's position; the
        ' reject paths above have already returned it there before exiting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle36_3.Top = triangle36_2.Top
            triangle36_3.Left = triangle36_2.Left


        End If


    End Sub



End Class
