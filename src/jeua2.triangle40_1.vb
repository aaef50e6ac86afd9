' Handles the mouse release on the draggable piece triangle40_1 on Panel1. A right click flips it
' to its other orientation. A left release tries to snap it beside a piece already on the board
' and then builds an arithmetic exercise from the numbers on the edges that touch. Placement is
' tried against three anchors in turn: a piece on its left, a piece on its right, then a piece
' below it. After a snap, the handler checks other placed neighbours at exact offsets of 30 pixels
' sideways and 53 pixels down, reading edge colours through couleur_triangle and edge numbers
' through chiffrage, both driven by the shared fields couleur1 and chiffre. A colour mismatch or
' an overlap sends the piece back to triangle40_2's location; a success shows a calculseul window
' with up to three rows of operands chosen by the shared field operation, and adds one to the
' placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle40_1. The flags trg1 to trh3 record which anchor
    ''' and which extra neighbours matched during this call. The chiffre* fields carry the edge
    ''' numbers from the matching steps to the results window, so they must all be set before the
    ''' window section reads them.
    ''' </summary>
    Private Sub triangle40_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_1.MouseUpEvent

        ' Button 2 is the right button. It swaps in the other orientation, triangle40_2, and
        ' brings it in front of overlapping pieces. The snap logic below does not run.
        If e.button = 2 Then
            triangle40_1.Visible = False
            triangle40_2.Visible = True
            triangle40_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. The placement logic below runs for any button
        ' other than 2, so a middle release still tries to snap the piece but leaves _mouseDown as
        ' it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Clears the flags of the previous drop. trg1, trg2 and trg3 mean the piece snapped to an
        ' anchor on its left, on its right, or below it. The trd* and trh* flags mean a further
        ' neighbour sideways or below also matched; each decides whether its row in the results
        ' window is filled or shown as a slash.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Numbers on this piece's own edges. Each result row pairs one of them with the number
        ' read from the neighbour touching that edge: chiffre1g with a piece on the left,
        ' chiffre1d with a piece on the right, chiffre1b with a piece below.
        chiffre1g = 8 : chiffre1d = 7 : chiffre1b = 8

        ' First attempt: find a placed anchor to the left of the drop point. The name loops build
        ' triangle1_2 through triangle61_6 with only the even suffixes 2, 4 and 6, and each name
        ' rescans every control of Panel1, so this costs 61 × 3 passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already fixed on the board. The
                        ' Top test keeps only pieces lying more than one piece height
                        ' (triangle1_1.Height) above socle1's top, so pieces down by socle1 cannot
                        ' act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' up to 12 characters of the suffix, so triangle12_4 gives coul12_4d.
                            ' couleur1 names the anchor's edge and is set just before
                            ' couleur_triangle runs; couleur, tested below, is the colour code
                            ' used for the match.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance: the drop must lie within 10 pixels, both ways, of
                            ' the spot 30 pixels right of the anchor at the same height. Example:
                            ' an anchor at Left 200, Top 100 and a drop at Left 236, Top 95 give
                            ' 236 − 230 = 6 and 95 − 100 = −5, both inside ±10, so it matches. A
                            ' drop at Left 245 gives 15 and is ignored.
                            If (triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left + 30) <= 10 And triangle40_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 1 or 4 are accepted on the anchor's d edge. Any
                                ' other code means the edges do not match: the piece goes back to
                                ' triangle40_2's location and the handler ends without counting
                                ' the piece or opening a window.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same edge name before chiffrage runs.
                                    ' The edge number is then taken from chiffred and saved in
                                    ' chiffre2d at once, because the later neighbour checks call
                                    ' chiffrage again and reuse the shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact snap: the rough drop position is replaced by the
                                    ' anchor's Top and its Left plus 30. The neighbour and overlap
                                    ' tests below use exact equality and depend on these whole
                                    ' offsets.
                                    triangle40_1.Top = ctrl.Top
                                    triangle40_1.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' searches here look for in other pieces. A later rejection
                                    ' has to turn it back on.
                                    triangle40_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle40_2's current position serves as the home spot for
                                    ' a rejected piece.
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Extra neighbour on the right. These checks run only after a left anchor snapped the
        ' piece, since their exact tests rely on that snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, neighbour searches do not apply the socle1
                            ' height limit: any placed even piece at the exact offset counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A piece is the right neighbour only if its Left is exactly 30
                                ' pixels beyond this one and its Top is the same. Its g edge is
                                ' the one touching this piece's right side.
                                If (triangle40_1.Left + 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top) Then
                                    ' Codes 3 or 4 accept the g edge. On a mismatch the piece is
                                    ' already disabled by the snap, so besides moving it home the
                                    ' handler must re-enable it, or it would stay marked as
                                    ' placed.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Number on the right neighbour's g edge, later paired
                                        ' with chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour below: a placed piece exactly 53 pixels lower at the same Left, whose h edge
        ' meets this piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left) Then
                                    ' Codes 2 or 4 accept the h edge. The number goes to chiffre4h
                                    ' for the third row, paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over pieces with the odd suffixes 1, 3 and 5, the same orientation as
        ' triangle40_1. If one of them is already placed at exactly this Top and Left, the drop is
        ' undone. The name test leaves out triangle40_1 itself, which after a snap is disabled at
        ' this very spot and would otherwise always match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then
                                ' The flags and numbers set above are left as they are, but Exit
                                ' Sub returns before the results window and the counter, so a
                                ' piece stacked on another yields no exercise.
                                triangle40_1.Enabled = True
                                triangle40_1.Top = triangle40_2.Top
                                triangle40_1.Left = triangle40_2.Left
                                triangle40_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Results for a left anchor. A new calculseul instance is created and shown for each
        ' successful drop; it is held only in a local variable. Its first row always holds the
        ' anchor's number chiffre2d against this piece's left number chiffre1g.
        If trg1 = 1 Then
            Dim FEN_RESULT As New calculseul
            FEN_RESULT.Show()
            ' operation selects the exercise, going by the sign written into signe1: 1 writes "+",
            ' 2 writes "-", 3 writes "x" and 4 writes ":". Any other value leaves this row's
            ' labels as calculseul sets them.
            If operation = 1 Then
                FEN_RESULT.chiffre1.Text = chiffre2d
                FEN_RESULT.chiffre2.Text = chiffre1g
                FEN_RESULT.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that wins the > test is written first. Example: if
                ' chiffred gave 3, then 3 > 8 fails and the row reads 8 - 3.
                If chiffre2d > chiffre1g Then
                    FEN_RESULT.chiffre1.Text = chiffre2d
                    FEN_RESULT.chiffre2.Text = chiffre1g
                Else
                    FEN_RESULT.chiffre1.Text = chiffre1g
                    FEN_RESULT.chiffre2.Text = chiffre2d
                End If
                FEN_RESULT.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer, so the order chosen below changes
                ' between runs.
                Randomize()
                ' Rnd() lies in [0, 1), so Rnd() * 2 + 1 lies in [1, 3) and Int turns it into 1 or
                ' 2, each about half the time. A result of 1 puts the anchor's number first.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    FEN_RESULT.chiffre1.Text = chiffre2d
                    FEN_RESULT.chiffre2.Text = chiffre1g
                Else
                    FEN_RESULT.chiffre1.Text = chiffre1g
                    FEN_RESULT.chiffre2.Text = chiffre2d
                End If
                FEN_RESULT.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    FEN_RESULT.chiffre1.Text = chiffre2d
                    FEN_RESULT.chiffre2.Text = chiffre1g
                Else
                    FEN_RESULT.chiffre1.Text = chiffre1g
                    FEN_RESULT.chiffre2.Text = chiffre2d
                End If
                FEN_RESULT.signe1.Text = ":"
            End If

            ' Second row, filled only when a right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same per-operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    FEN_RESULT.chiffre3.Text = chiffre3g
                    FEN_RESULT.chiffre4.Text = chiffre1d
                    FEN_RESULT.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        FEN_RESULT.chiffre3.Text = chiffre3g
                        FEN_RESULT.chiffre4.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre3.Text = chiffre1d
                        FEN_RESULT.chiffre4.Text = chiffre3g
                    End If
                    FEN_RESULT.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        FEN_RESULT.chiffre3.Text = chiffre3g
                        FEN_RESULT.chiffre4.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre3.Text = chiffre1d
                        FEN_RESULT.chiffre4.Text = chiffre3g
                    End If
                    FEN_RESULT.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        FEN_RESULT.chiffre3.Text = chiffre3g
                        FEN_RESULT.chiffre4.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre3.Text = chiffre1d
                        FEN_RESULT.chiffre4.Text = chiffre3g
                    End If
                    FEN_RESULT.signe2.Text = ":"
                End If
            End If
            ' Third row, for a matched neighbour below, pairing chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    FEN_RESULT.chiffre5.Text = chiffre4h
                    FEN_RESULT.chiffre6.Text = chiffre1b
                    FEN_RESULT.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        FEN_RESULT.chiffre5.Text = chiffre4h
                        FEN_RESULT.chiffre6.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre5.Text = chiffre1b
                        FEN_RESULT.chiffre6.Text = chiffre4h
                    End If
                    FEN_RESULT.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        FEN_RESULT.chiffre5.Text = chiffre4h
                        FEN_RESULT.chiffre6.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre5.Text = chiffre1b
                        FEN_RESULT.chiffre6.Text = chiffre4h
                    End If
                    FEN_RESULT.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        FEN_RESULT.chiffre5.Text = chiffre4h
                        FEN_RESULT.chiffre6.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre5.Text = chiffre1b
                        FEN_RESULT.chiffre6.Text = chiffre4h
                    End If
                    FEN_RESULT.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour shows slashes, and its answer box resultat2 or
            ' resultat3 is disabled so it cannot take input.
            If trd1 = 0 Then
                FEN_RESULT.chiffre3.Text = "/"
                FEN_RESULT.chiffre4.Text = "/"
                FEN_RESULT.resultat2.Text = "/"
                FEN_RESULT.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                FEN_RESULT.chiffre5.Text = "/"
                FEN_RESULT.chiffre6.Text = "/"
                FEN_RESULT.resultat3.Text = "/"
                FEN_RESULT.resultat3.Enabled = False
            End If
            ' With neither extra row in use, the total box is shown as a slash and disabled. One
            ' extra row is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                FEN_RESULT.total.Text = "/"
                FEN_RESULT.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x" as a prefix; for example, a nombrechiffre of 3 gives "3 x". Labels of unused
            ' rows are left unchanged.
            If chiffremultiple = 1 Then
                FEN_RESULT.m1.Text = nombrechiffre & " x"
                FEN_RESULT.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    FEN_RESULT.m3.Text = nombrechiffre & " x"
                    FEN_RESULT.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    FEN_RESULT.m5.Text = nombrechiffre & " x"
                    FEN_RESULT.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, only when no left anchor matched: find a placed anchor to the right of
        ' the drop point, with the same tolerance and height limit as the first attempt.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. Example: with
                                ' an anchor at Left 200, a drop at Left 176 gives 176 − 170 = 6,
                                ' inside ±10, so the piece snaps to Left 170.
                                If (triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left - 30) <= 10 And triangle40_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g edge must have code 3 or 4. Its number is
                                    ' kept in chiffre2g and paired with chiffre1d in the first
                                    ' row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_1.Top = ctrl.Top
                                        triangle40_1.Left = ctrl.Left - 30
                                        triangle40_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour on the left: exactly 30 pixels to the left at the same Top. Its d edge
            ' must have code 1 or 4, and its number goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour below, checked as in the first attempt, storing chiffre4h and setting
            ' trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check as after the first attempt. It also runs when trg2 is 0, and then
            ' tests the unsnapped drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then
                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Results for a right anchor. The first row is chiffre2g against chiffre1d, the second
            ' is chiffre3d against chiffre1g, and the third is chiffre4h against chiffre1b, with
            ' the same sign and ordering rules per operation.
            If trg2 = 1 Then
                Dim FEN_RESULT As New calculseul
                FEN_RESULT.Show()
                If operation = 1 Then
                    FEN_RESULT.chiffre1.Text = chiffre2g
                    FEN_RESULT.chiffre2.Text = chiffre1d
                    FEN_RESULT.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        FEN_RESULT.chiffre1.Text = chiffre2g
                        FEN_RESULT.chiffre2.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1d
                        FEN_RESULT.chiffre2.Text = chiffre2g
                    End If
                    FEN_RESULT.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        FEN_RESULT.chiffre1.Text = chiffre2g
                        FEN_RESULT.chiffre2.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1d
                        FEN_RESULT.chiffre2.Text = chiffre2g
                    End If
                    FEN_RESULT.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        FEN_RESULT.chiffre1.Text = chiffre2g
                        FEN_RESULT.chiffre2.Text = chiffre1d
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1d
                        FEN_RESULT.chiffre2.Text = chiffre2g
                    End If
                    FEN_RESULT.signe1.Text = ":"
                End If

                ' Filled only when a left neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        FEN_RESULT.chiffre3.Text = chiffre3d
                        FEN_RESULT.chiffre4.Text = chiffre1g
                        FEN_RESULT.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = ":"
                    End If
                End If

                ' Filled only when a neighbour below matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        FEN_RESULT.chiffre5.Text = chiffre4h
                        FEN_RESULT.chiffre6.Text = chiffre1b
                        FEN_RESULT.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get slashes and disabled answer boxes, as in the first results
                ' block.
                If trd2 = 0 Then
                    FEN_RESULT.chiffre3.Text = "/"
                    FEN_RESULT.chiffre4.Text = "/"
                    FEN_RESULT.resultat2.Text = "/"
                    FEN_RESULT.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    FEN_RESULT.chiffre5.Text = "/"
                    FEN_RESULT.chiffre6.Text = "/"
                    FEN_RESULT.resultat3.Text = "/"
                    FEN_RESULT.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    FEN_RESULT.total.Text = "/"
                    FEN_RESULT.total.Enabled = False
                End If
                ' The same nombrechiffre prefixes, applied only to rows in use.
                If chiffremultiple = 1 Then
                    FEN_RESULT.m1.Text = nombrechiffre & " x"
                    FEN_RESULT.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        FEN_RESULT.m3.Text = nombrechiffre & " x"
                        FEN_RESULT.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        FEN_RESULT.m5.Text = nombrechiffre & " x"
                        FEN_RESULT.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, only when neither sideways anchor matched: find a placed anchor just
        ' below the drop point.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The drop must lie within 10 pixels of the spot 53 pixels above
                                ' the anchor, at the same Left. Example: with an anchor at Top
                                ' 300, a drop at Top 250 gives 250 − 300 + 53 = 3, inside ±10, so
                                ' the piece snaps to Top 247.
                                If (triangle40_1.Top - ctrl.Top + 53 <= 10 And triangle40_1.Top - ctrl.Top + 53 >= -10 And triangle40_1.Left - ctrl.Left <= 10 And triangle40_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The anchor's h edge number, chiffre2h, is paired with
                                        ' chiffre1b in the first row.
                                        triangle40_1.Top = ctrl.Top - 53
                                        triangle40_1.Left = ctrl.Left
                                        triangle40_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the snapped piece, 30 pixels left at the same Top. A d edge with
            ' code 1 or 4 stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour, 30 pixels right at the same Top. A g edge with code 3 or 4 stores
            ' chiffre3g and sets the same trd3 flag the left neighbour uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle40_1.Left + 30 = ctrl3.Left And triangle40_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check as in the earlier attempts, undoing a drop that lands exactly on
            ' another placed odd piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then
                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Results for an anchor below. The first row is chiffre2h against chiffre1b; the
            ' second row, used when trd3 is 1, writes chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim FEN_RESULT As New calculseul
                FEN_RESULT.Show()


                If operation = 1 Then
                    FEN_RESULT.chiffre1.Text = chiffre2h
                    FEN_RESULT.chiffre2.Text = chiffre1b
                    FEN_RESULT.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        FEN_RESULT.chiffre1.Text = chiffre2h
                        FEN_RESULT.chiffre2.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1b
                        FEN_RESULT.chiffre2.Text = chiffre2h
                    End If
                    FEN_RESULT.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        FEN_RESULT.chiffre1.Text = chiffre2h
                        FEN_RESULT.chiffre2.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1b
                        FEN_RESULT.chiffre2.Text = chiffre2h
                    End If
                    FEN_RESULT.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        FEN_RESULT.chiffre1.Text = chiffre2h
                        FEN_RESULT.chiffre2.Text = chiffre1b
                    Else
                        FEN_RESULT.chiffre1.Text = chiffre1b
                        FEN_RESULT.chiffre2.Text = chiffre2h
                    End If
                    FEN_RESULT.signe1.Text = ":"
                End If

                ' Second row, with the same per-operation ordering rules as the first row.
                If trd3 = 1 Then
                    If operation = 1 Then
                        FEN_RESULT.chiffre3.Text = chiffre3d
                        FEN_RESULT.chiffre4.Text = chiffre1g
                        FEN_RESULT.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            FEN_RESULT.chiffre3.Text = chiffre3d
                            FEN_RESULT.chiffre4.Text = chiffre1g
                        Else
                            FEN_RESULT.chiffre3.Text = chiffre1g
                            FEN_RESULT.chiffre4.Text = chiffre3d
                        End If
                        FEN_RESULT.signe2.Text = ":"
                    End If
                End If
                ' Third row pairs chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        FEN_RESULT.chiffre5.Text = chiffre4h
                        FEN_RESULT.chiffre6.Text = chiffre1b
                        FEN_RESULT.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            FEN_RESULT.chiffre5.Text = chiffre4h
                            FEN_RESULT.chiffre6.Text = chiffre1b
                        Else
                            FEN_RESULT.chiffre5.Text = chiffre1b
                            FEN_RESULT.chiffre6.Text = chiffre4h
                        End If
                        FEN_RESULT.signe3.Text = ":"
                    End If
                End If

                ' A missing second or third row is shown as slashes, with its answer box disabled.
                If trd3 = 0 Then
                    FEN_RESULT.chiffre3.Text = "/"
                    FEN_RESULT.chiffre4.Text = "/"
                    FEN_RESULT.resultat2.Text = "/"
                    FEN_RESULT.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    FEN_RESULT.chiffre5.Text = "/"
                    FEN_RESULT.chiffre6.Text = "/"
                    FEN_RESULT.resultat3.Text = "/"
                    FEN_RESULT.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    FEN_RESULT.total.Text = "/"
                    FEN_RESULT.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    FEN_RESULT.m1.Text = nombrechiffre & " x"
                    FEN_RESULT.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        FEN_RESULT.m3.Text = nombrechiffre & " x"
                        FEN_RESULT.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        FEN_RESULT.m5.Text = nombrechiffre & " x"
                        FEN_RESULT.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Any of the three anchors counts as one placed piece: the shared tally compteurtriangle
        ' goes up by one and is shown in compteur. Rejected drops have already left through Exit
        ' Sub and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was in range at all, so the piece returns to triangle40_2's location. It was
        ' never disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_1.Top = triangle40_2.Top
            triangle40_1.Left = triangle40_2.Left
        End If

    End Sub
End Class
