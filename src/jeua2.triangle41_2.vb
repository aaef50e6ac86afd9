' Handles the release of the piece triangle41_2 on the board in Panel1. It tries to snap the piece
' next to a placed piece, checks the colour code on each touching edge, and then opens a
' calculseul form with one arithmetic row per matching edge. Placed pieces are the disabled
' controls named triangle{n}_{m}, and a successful snap disables this piece as well. Three
' attempts run in a fixed order (right of a piece, left of a piece, then below a piece), and each
' later attempt runs only if the earlier ones found nothing. The code sets couleur1 before each
' couleur_triangle call and reads couleur afterwards, and sets chiffre before each chiffrage call
' and reads chiffred, chiffreg or chiffreb afterwards; any mismatch or overlap sends the piece
' back to triangle41_1's position.
Imports System.Drawing.Image
Imports System.Math
Imports System.Random


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece, and the piece's Top and Left at that moment are
    ''' taken as the drop position for all the tests below.
    ''' </summary>
    Private Sub triangle41_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_2.MouseUpEvent
        ' Button 2 is the right mouse button in the ActiveX mouse event convention. It swaps this
        ' piece for triangle41_3 and brings that one to the front. The placement checks below do not
        ' run for triangle41_2 afterwards.
        If e.button = 2 Then
            triangle41_2.Visible = False
            triangle41_3.Visible = True
            triangle41_3.BringToFront()
            Return
        End If
        ' Only a left-button release clears _mouseDown. Any button other than 1 or 2 falls through
        ' to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These are shared fields. trg1, trg2 and trg3 record which snap attempt succeeded, and
        ' the trd and trh flags record whether the second and third neighbours matched. They must
        ' be cleared on every release, or values from an earlier drop would fill rows, open forms
        ' or bump the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values this piece carries on its g, d and h edges. Each one is the fixed
        ' second operand paired with the value chiffrage returns for the neighbour's facing edge.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 1

        ' First attempt: look for a placed piece that this piece can snap to the right of. Only
        ' names ending in _1, _3 or _5 with indices 1 to 61 are candidates, and each name is found
        ' by scanning every control in Panel1, which means 183 full scans of the panel.
        For a = 1 To 61
            For b = 1 To 5 Step +2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test lets a
                        ' candidate match only while this piece is higher than socle1's top by at
                        ' least triangle1_1's height; a drop lower than that matches nothing in
                        ' this pass.
                        If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 gives couleur1 = "coul7_3d". The trailing d is the same
                            ' suffix used for the chiffre name and for the chiffred field read
                            ' afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate, even one that is
                            ' out of range. Only the couleur left by a candidate that also passes
                            ' the distance test below is acted on.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' candidate. With the candidate at Top 100, Left 200, a drop at Top
                            ' 106, Left 222 snaps to 100/230, while a drop at Left 219 (11 short)
                            ' does not.
                            If triangle41_2.Top - ctrl.Top <= 10 And triangle41_2.Top - ctrl.Top >= -10 And triangle41_2.Left - (ctrl.Left + 30) <= 10 And triangle41_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept a neighbour on this side. Any
                                ' other code on an in-range candidate rejects the drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage leaves the candidate's value in chiffred. Copying
                                    ' it into chiffre2d keeps it for the form built further down.
                                    chiffre2d = chiffred
                                    ' Setting the exact coordinates matters because the later
                                    ' neighbour and overlap checks compare with = instead of a
                                    ' tolerance. Disabling the piece makes it count as placed in
                                    ' the Enabled tests these scans use.
                                    triangle41_2.Top = ctrl.Top
                                    triangle41_2.Left = ctrl.Left + 30
                                    triangle41_2.Enabled = False
                                    ' The scan keeps going after a match, so a later in-range
                                    ' candidate can overwrite the position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On rejection the piece jumps back onto triangle41_1's
                                    ' position and the handler leaves, so neither the form nor the
                                    ' counter is reached.
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This runs only after a right-side snap. It checks for a placed piece exactly 30 pixels
        ' further right at the same Top, whose g-side colour must be 2 or 4; that piece's value
        ' becomes chiffre3g and sets trd1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here because this piece's coordinates
                                ' were just copied from a placed piece.
                                If triangle41_2.Left + 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash undoes the snap. The piece goes back to
                                        ' triangle41_1's spot and is enabled again, so it no
                                        ' longer counts as placed.
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next it looks for a placed piece exactly 53 pixels higher at the same Left. Any colour
        ' code from 1 to 4 on that piece's b side is accepted, its value is stored in chiffre4b,
        ' and trh1 is set.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left Then
                                    ' A piece directly above with a code outside 1 to 4 still
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard runs whether or not a snap happened. If a placed piece numbered _2,
        ' _4 or _6 sits at exactly this piece's position, the drop is cancelled. This piece's own
        ' name is excluded because, once disabled, it would match itself.
        For h = 1 To 61
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                triangle41_2.Enabled = True
                                triangle41_2.Top = triangle41_1.Top
                                triangle41_2.Left = triangle41_1.Left
                                triangle41_2.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for a right-side snap. Row 1 pairs the left neighbour's d value
        ' (chiffre2d) with this piece's g value, and operation picks the sign: 1 gives +, 2 gives
        ' -, 3 gives x, 4 gives :.
        If trg1 = 1 Then
            ' A new form is created for each successful snap, and the handler keeps no reference
            ' to it once it returns.
            Dim calculg As New calculseul
            calculg.Show()
            If operation = 1 Then
                ' Operands are written straight into Text properties. If operation is outside 1 to
                ' 4, row 1 keeps whatever the new form already holds.
                calculg.chiffre1.Text = chiffre2d
                calculg.chiffre2.Text = chiffre1g
                calculg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts whichever operand compares greater first. With chiffre2d = 3
                ' and chiffre1g = 1 the row reads 3 - 1; with chiffre2d = 0 it reads 1 - 0.
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so Int(2 * Rnd() + 1) is either 1 or 2, which
                ' randomly picks the operand order for multiplication. Randomize reseeds from the
                ' system timer on every call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculg.chiffre1.Text = chiffre2d
                    calculg.chiffre2.Text = chiffre1g
                Else
                    calculg.chiffre1.Text = chiffre1g
                    calculg.chiffre2.Text = chiffre2d
                End If
                calculg.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g value (chiffre3g) with this piece's d value, and
            ' is built only when that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre3.Text = chiffre3g
                    calculg.chiffre4.Text = chiffre1d
                    calculg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculg.chiffre3.Text = chiffre3g
                        calculg.chiffre4.Text = chiffre1d
                    Else
                        calculg.chiffre3.Text = chiffre1d
                        calculg.chiffre4.Text = chiffre3g
                    End If
                    calculg.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper piece's b value (chiffre4b) with this piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre5.Text = chiffre4b
                    calculg.chiffre6.Text = chiffre1h
                    calculg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculg.chiffre5.Text = chiffre4b
                        calculg.chiffre6.Text = chiffre1h
                    Else
                        calculg.chiffre5.Text = chiffre1h
                        calculg.chiffre6.Text = chiffre4b
                    End If
                    calculg.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their result box is disabled, so
            ' only matched rows stay enabled.
            If trd1 = 0 Then
                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If
            ' When only row 1 is present, the total field is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get a prefix built from
            ' nombrechiffre and " x"; for example, 3 gives "3 x". Rows left as "/" keep their
            ' labels.
            If chiffremultiple = 1 Then
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when no right-side snap happened. It snaps this piece 30 pixels
        ' before a placed piece's Left, using that candidate's g-side colour (2 or 4) and its g
        ' value.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies here as in the first
                            ' attempt.
                            If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 pixels around ctrl.Left - 30, so a candidate
                                ' at Left 200 accepts drops with Left from 160 to 180.
                                If triangle41_2.Top - ctrl.Top <= 10 And triangle41_2.Top - ctrl.Top >= -10 And triangle41_2.Left - (ctrl.Left - 30) <= 10 And triangle41_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_2.Top = ctrl.Top
                                        triangle41_2.Left = ctrl.Left - 30
                                        triangle41_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-of snap, the second neighbour is the placed piece 30 pixels further
            ' left. Its d colour must be 1 or 4, and its value goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same upper-neighbour test as in the first attempt, writing chiffre4b and
            ' trh2 instead.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_2.Top - 53 = ctrl3.Top And triangle41_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, repeated for this attempt's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a left-of snap. Row 1 pairs the right neighbour's g value with this piece's
            ' d value, row 2 pairs the far-left piece's d value with this piece's g value, and row
            ' 3 pairs the upper piece's b value with this piece's h value.
            If trg2 = 1 Then
                Dim calculd As New calculseul
                calculd.Show()
                If operation = 1 Then
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The sign and ordering rules match the first form: larger-first for - and :,
                    ' and random order for x.
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd.chiffre1.Text = chiffre2g
                        calculd.chiffre2.Text = chiffre1d
                    Else
                        calculd.chiffre1.Text = chiffre1d
                        calculd.chiffre2.Text = chiffre2g
                    End If
                    calculd.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the far-left piece matched; otherwise the "/" block
                ' further down takes over.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd.chiffre3.Text = chiffre3d
                            calculd.chiffre4.Text = chiffre1g
                        Else
                            calculd.chiffre3.Text = chiffre1g
                            calculd.chiffre4.Text = chiffre3d
                        End If
                        calculd.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses chiffre4b, which was written by this attempt's upper-neighbour test.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4b
                        calculd.chiffre6.Text = chiffre1h
                        calculd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculd.chiffre5.Text = chiffre4b
                            calculd.chiffre6.Text = chiffre1h
                        Else
                            calculd.chiffre5.Text = chiffre1h
                            calculd.chiffre6.Text = chiffre4b
                        End If
                        calculd.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and disabled the same way as in the first form.
                If trd2 = 0 Then
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If
                ' The labels are prefixed only for rows that hold real operands.
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side snap happened. It snaps this piece directly
        ' under a placed piece, 53 pixels below its Top, and accepts any b-side colour from 1 to
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with the candidate at Top 100, Left 200, a drop at
                                ' Top 160, Left 195 gives 160 - 100 - 53 = 7 and a Left difference
                                ' of -5. Both are within ±10, so the piece lands at Top 153, Left
                                ' 200.
                                If triangle41_2.Top - ctrl.Top - 53 <= 10 And triangle41_2.Top - ctrl.Top - 53 >= -10 And triangle41_2.Left - ctrl.Left <= 10 And triangle41_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_2.Top = ctrl.Top + 53
                                        triangle41_2.Left = ctrl.Left
                                        triangle41_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours are checked relative to the new position. The piece 30 pixels to the
            ' left must show d colour 1 or 4, and its value goes to chiffre3d with trd3 set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_2.Left - 30 = ctrl2.Left And triangle41_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece 30 pixels to the right must show g colour 2 or 4, and its value goes to
            ' chiffre4g with trh3 set.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_2.Left + 30 = ctrl3.Left And triangle41_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard for the below-snap position.
            For h = 1 To 61
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_2.Top = ctrl4.Top And triangle41_2.Left = ctrl4.Left And ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a below snap. Row 1 pairs the upper piece's b value (chiffre2b) with this
            ' piece's h value, row 2 pairs the left piece's d value with this piece's g value, and
            ' row 3 pairs the right piece's g value with this piece's d value.
            If trg3 = 1 Then
                Dim calculb As New calculseul
                calculb.Show()
                If operation = 1 Then
                    calculb.chiffre1.Text = chiffre2b
                    calculb.chiffre2.Text = chiffre1h
                    calculb.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculb.chiffre1.Text = chiffre2b
                        calculb.chiffre2.Text = chiffre1h
                    Else
                        calculb.chiffre1.Text = chiffre1h
                        calculb.chiffre2.Text = chiffre2b
                    End If
                    calculb.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculb.chiffre1.Text = chiffre2b
                        calculb.chiffre2.Text = chiffre1h
                    Else
                        calculb.chiffre1.Text = chiffre1h
                        calculb.chiffre2.Text = chiffre2b
                    End If
                    calculb.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculb.chiffre1.Text = chiffre2b
                        calculb.chiffre2.Text = chiffre1h
                    Else
                        calculb.chiffre1.Text = chiffre1h
                        calculb.chiffre2.Text = chiffre2b
                    End If
                    calculb.signe1.Text = ":"
                End If

                ' Row 2 here uses the left neighbour found in the third attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculb.chiffre3.Text = chiffre3d
                        calculb.chiffre4.Text = chiffre1g
                        calculb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculb.chiffre3.Text = chiffre3d
                            calculb.chiffre4.Text = chiffre1g
                        Else
                            calculb.chiffre3.Text = chiffre1g
                            calculb.chiffre4.Text = chiffre3d
                        End If
                        calculb.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculb.chiffre3.Text = chiffre3d
                            calculb.chiffre4.Text = chiffre1g
                        Else
                            calculb.chiffre3.Text = chiffre1g
                            calculb.chiffre4.Text = chiffre3d
                        End If
                        calculb.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculb.chiffre3.Text = chiffre3d
                            calculb.chiffre4.Text = chiffre1g
                        Else
                            calculb.chiffre3.Text = chiffre1g
                            calculb.chiffre4.Text = chiffre3d
                        End If
                        calculb.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses chiffre4g against chiffre1d, because in this attempt the third
                ' neighbour is the one on the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculb.chiffre5.Text = chiffre4g
                        calculb.chiffre6.Text = chiffre1d
                        calculb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculb.chiffre5.Text = chiffre4g
                            calculb.chiffre6.Text = chiffre1d
                        Else
                            calculb.chiffre5.Text = chiffre1d
                            calculb.chiffre6.Text = chiffre4g
                        End If
                        calculb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculb.chiffre5.Text = chiffre4g
                            calculb.chiffre6.Text = chiffre1d
                        Else
                            calculb.chiffre5.Text = chiffre1d
                            calculb.chiffre6.Text = chiffre4g
                        End If
                        calculb.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculb.chiffre5.Text = chiffre4g
                            calculb.chiffre6.Text = chiffre1d
                        Else
                            calculb.chiffre5.Text = chiffre1d
                            calculb.chiffre6.Text = chiffre4g
                        End If
                        calculb.signe3.Text = ":"
                    End If
                End If

                ' Unmatched side rows are blanked and disabled the same way as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculb.chiffre3.Text = "/"
                    calculb.chiffre4.Text = "/"
                    calculb.resultat2.Text = "/"
                    calculb.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculb.chiffre5.Text = "/"
                    calculb.chiffre6.Text = "/"
                    calculb.resultat3.Text = "/"
                    calculb.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculb.total.Text = "/"
                    calculb.total.Enabled = False
                End If

                ' The prefix labels follow the same rule as in the other forms.
                If chiffremultiple = 1 Then
                    calculb.m1.Text = nombrechiffre & " x"
                    calculb.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculb.m3.Text = nombrechiffre & " x"
                        calculb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculb.m5.Text = nombrechiffre & " x"
                        calculb.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no attempt snapped, the piece is sent back to triangle41_1's position. The early
        ' returns above skip both this reset and the counter.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_2.Top = triangle41_1.Top
            triangle41_2.Left = triangle41_1.Left
        End If
        ' Each snap that survives every check adds one to compteurtriangle and shows the new count
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
