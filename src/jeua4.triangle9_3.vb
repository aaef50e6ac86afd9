' Partial class of the jeua4 form that handles dropping the piece triangle9_3 onto Panel1. The
' drop handler searches for an already placed piece, meaning a disabled control, that lies near
' the drop point. It checks side codes by setting couleur1 and then reading couleur after calling
' couleur_triangle. When the codes match, it snaps the piece into place and reads side numbers by
' setting chiffre and then reading chiffred, chiffreg or chiffreh after calling chiffrage. It then
' checks the neighbouring pieces, rejects a drop onto an occupied spot, and fills a new calculseul
' window with up to three number pairs for the current operation. Each of these steps shares state
' through fields that persist between calls, so the order in which those fields are set and read
' matters.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle9_3. The right-button branch returns, so the placement checks do
    ''' not run on a right release. The attachments are tried in a fixed order: to the right of a
    ''' placed piece, then to its left, then above it. The first case that finds a piece in range
    ''' decides the outcome, and at most one exercise window opens.
    ''' </summary>
    Private Sub triangle9_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_3.MouseUpEvent
        ' Button code 2 swaps this piece out: it is hidden, and triangle9_4 is shown on top of it.
        ' The handler returns before any flag is reset, any piece is moved or the counter changes.
        If e.button = 2 Then
            triangle9_3.Visible = False
            triangle9_4.Visible = True
            triangle9_4.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. Any other code except 2 still runs the placement
        ' logic below, but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags outlive the call, so they are cleared first. Otherwise a drop would see
        ' attachments found on an earlier drop. The flags trg1/trg2/trg3 record which main case
        ' attached, trd* a side neighbour, and trh* a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own side numbers, set again on every drop: 5 for its g side, 4
        ' for its d side and 9 for its b side. Each is paired with the number read from the piece
        ' it touches. For example, when attaching to the right of a placed piece, that piece's d
        ' number meets the 5 held in chiffre1g.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 9

        ' Case 1 tries attaching to the right of a placed piece. The loops build every name from
        ' triangle1_2 to triangle61_6 with an even suffix (2, 4, 6), that is 183 names, and for
        ' each name they walk all of Panel1's controls to find the one with that name.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. It is only a candidate if
                        ' its Top is above the base's Top by more than one piece height
                        ' (triangle1_1.Height), which leaves out pieces resting lower than that.
                        If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields "12_4" and couleur1 becomes "coul12_4d". The
                            ' letter at the end picks which side's code is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is given the name in couleur1, and the test below
                            ' reads couleur after the call, so couleur1 must be set first.
                            couleur_triangle()

                            ' This accepts a drop within 10 pixels of the spot 30 pixels right of
                            ' the candidate, on both axes. For example, with a candidate at Left
                            ' 100 and Top 200, a drop at Left 135 and Top 205 gives differences of
                            ' 5 and 5, so it is in range.
                            If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left + 30) <= 10 And triangle9_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 1 or the shared code 4 on the placed piece's d side allows
                                ' a right-hand attachment. Any other code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven by the name in chiffre, and the d number
                                    ' is read afterwards from chiffred. It is kept in chiffre2d
                                    ' for the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly to the target spot (Left 130, Top
                                    ' 200 in the example above). Disabling it puts it in the state
                                    ' that these scans treat as a placed piece.
                                    triangle9_3.Top = ctrl.Top
                                    triangle9_3.Left = ctrl.Left + 30
                                    triangle9_3.Enabled = False
                                    ' The scan does not stop here. A later candidate is measured
                                    ' against the snapped position rather than the original drop
                                    ' point.
                                    trg1 = 1
                                Else
                                    ' On a code mismatch the piece is sent back to triangle9_2's
                                    ' position and the handler ends. No window opens and the
                                    ' counter stays unchanged.
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once attached, this pass looks for a second placed piece on the right, touching this
        ' piece's d side. The test is exact equality with no tolerance, because the position has
        ' already been snapped.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.enabled = False Then

                                ' The neighbour on the right meets this piece with its g side, so
                                ' the g code is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle9_3.Left + 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this piece's d number,
                                        ' chiffre1d, in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole placement. The
                                        ' piece returns to triangle9_2's position and is enabled
                                        ' again, because the snap above had disabled it.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This pass looks for a placed piece directly below, exactly 53 pixels lower with the same
        ' Left. Its h number is paired with this piece's b number, chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' Vertical neighbours are 53 pixels apart, while horizontal
                                ' neighbours are 30 pixels apart.
                                If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a wrong h code sends the
                                        ' piece back and re-enables it before returning.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check scans names with odd suffixes (1, 3, 5). That range includes
        ' triangle9_3 itself, hence the name test. Any other placed piece at exactly the same Top
        ' and Left makes the drop invalid.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' This runs even when case 1 did not attach, so an unattached drop
                            ' that lands exactly on an odd-suffixed placed piece also returns to
                            ' triangle9_2's position here.
                            If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                triangle9_3.Enabled = True
                                triangle9_3.Top = triangle9_2.Top
                                triangle9_3.Left = triangle9_2.Left
                                triangle9_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful drop. Show does not
            ' wait, so the labels are filled in after the window is already visible.
            Dim calcul As calculseul = New calculseul
            calcul.Show()
            ' The operation codes are 1 = "+", 2 = "-", 3 = "x" and 4 = ":". Row 1 pairs the
            ' placed piece's d number with this piece's g number.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Subtraction puts the larger number first. For example, with chiffre2d 3 and
                ' chiffre1g 5, the row shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This is a coin flip deciding which number comes first in the product.
                ' Randomize reseeds the generator from the system timer first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first, just as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 is filled only when a right-hand neighbour was accepted, using the same
            ' operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' For subtraction and division, the larger of the neighbour's g number and
                    ' this piece's d number goes first.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own coin flip, so the order can differ
                    ' from row to row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a piece below was accepted, pairing its h number with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If
            ' Rows with no neighbour are marked "/" and their result box is disabled, so only rows
            ' that exist can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving row 1 on
            ' its own.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's two m labels get nombrechiffre followed
            ' by " x". Rows 2 and 3 get them only if they were filled.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Case 2 runs only if case 1 did not attach. It tries placing this piece 30 pixels to the
        ' left of a placed piece, so this piece's d side meets that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The g code is looked up because the placed piece lies to the
                                ' right and shows its g side to this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The target spot is 30 pixels left of the candidate. With a
                                ' candidate at Left 100, a drop at Left 62 gives a difference of
                                ' -8, which is within the 10-pixel range, and the piece snaps to
                                ' Left 70.
                                If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left - 30) <= 10 And triangle9_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Code 2 or the shared code 4 allows attaching on the g side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is read after chiffrage and later paired with
                                        ' this piece's d number, chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle9_3.Top = ctrl.Top
                                        triangle9_3.Left = ctrl.Left - 30
                                        triangle9_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        ' A code mismatch returns the piece to triangle9_2's
                                        ' position and ends the handler. Enabled is left unchanged
                                        ' here.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a neighbour on the left, exactly 30 pixels left of the snapped
            ' position, whose d side meets this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Exact equality is used because the piece now sits on the
                                    ' grid set by the snap.
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A wrong d code on the left neighbour undoes the
                                            ' placement and re-enables the piece.
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a piece directly below is the same as in case 1. It writes chiffre4h
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    ' The piece below must sit exactly 53 pixels lower, and its h
                                    ' code must be 3 or the shared code 4.
                                    If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the case 2 position, again skipping this piece's
            ' own name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                ' An exact match in Top and Left with another placed odd-suffixed
                                ' piece sends this piece back and ends the handler before any
                                ' window opens.
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 2 window is built like case 1's, but row 1 pairs the placed piece's g
            ' number with this piece's d number.
            If trg2 = 1 Then
                Dim calcul As calculseul = New calculseul
                calcul.Show()
                If operation = 1 Then
                    ' Addition keeps the placed piece's number first.
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first. With chiffre2g 7 and chiffre1d
                    ' 4, the row shows 7 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' A new coin flip decides the order of the factors in the product.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 here uses the left neighbour's d number against this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' For addition the neighbour's number is shown first.
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the same pairing of the piece below as in case 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows get "/" and disabled result boxes, exactly as in case 1.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The m labels are filled only for rows that exist.
                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Case 3 runs only when neither side attachment succeeded. It tries placing this piece
        ' above a placed piece, so that piece's h side meets this piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece lies below and is matched on its h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The target spot is 53 pixels above the candidate. With a
                                ' candidate at Top 300 and Left 100, a drop at Top 250 and Left
                                ' 105 gives 250 - 300 + 53 = 3 vertically and 5 horizontally, so
                                ' it snaps to Top 247, Left 100.
                                If triangle9_3.Top - ctrl.Top + 53 <= 10 And triangle9_3.Top - ctrl.Top + 53 >= -10 And triangle9_3.Left - ctrl.Left <= 10 And triangle9_3.Left - ctrl.Left >= -10 Then
                                    ' Code 3 or the shared code 4 allows attaching on the h side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle9_3.Top = ctrl.Top - 53
                                        triangle9_3.Left = ctrl.Left
                                        triangle9_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch sends the piece back without changing
                                        ' Enabled, and the handler ends.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a neighbour on the left, exactly 30 pixels away, and reads its d
            ' side.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' The neighbour's Top must equal the snapped Top exactly.
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd3 = 1
                                        Else
                                            ' A mismatched left neighbour undoes the placement and
                                            ' re-enables the piece.
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a neighbour on the right, exactly 30 pixels away, and reads its g
            ' side. It sets the same trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' The right-hand neighbour's Left must be exactly 30 pixels
                                    ' greater than this piece's Left.
                                    If triangle9_3.Left + 30 = ctrl3.Left And triangle9_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg


                                            trd3 = 1
                                        Else
                                            ' A mismatched right neighbour also undoes the
                                            ' placement and returns the piece.
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the position reached in case 3.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 3 window puts the lower piece's h number against this piece's b number in
            ' row 1.
            If trg3 = 1 Then
                Dim calcul As calculseul = New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction and division show the larger of chiffre2h and chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' A coin flip sets the order of the factors.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"

                End If
                ' Row 2 is filled from chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The larger value goes first for subtraction.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If
                ' Rows with no matching neighbour are marked "/" and disabled.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither extra row exists.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other two cases.
                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' A successful attachment in any one case adds one to the placed-piece counter and shows
        ' the new value. Any earlier Exit Sub skips this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no case attached, the piece returns to triangle9_2's position. Enabled is not
        ' touched, so it keeps whatever state it had before.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_3.Top = triangle9_2.Top
            triangle9_3.Left = triangle9_2.Left
        End If
    End Sub

End Class
