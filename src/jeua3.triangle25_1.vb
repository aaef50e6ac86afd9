' Handles the mouse release on the piece triangle25_1 inside Panel1. A right-click hides it in
' favour of triangle25_2; any other release tries to snap it against a piece already placed. The
' snap is tried in a fixed order: to the right of a placed piece, then to its left, then 53 px
' above it. Each attempt finds pieces by building control names and scanning Panel1.Controls,
' putting a key into couleur1 or chiffre before calling couleur_triangle or chiffrage, and reading
' couleur or chiffreg/chiffred/chiffreh afterwards. A mismatch or an overlap sends the piece back
' to triangle25_2's position; a successful snap opens a calculseul window and advances the shared
' placement counter.
Imports System.Media
Imports AxTransPicture
Imports System.Runtime.InteropServices

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For any release except a right-click, the piece ends either snapped against a placed piece
    ''' or back at triangle25_2's Top and Left. Each Exit Sub below skips the counter update at the
    ''' end of the handler.
    ''' </summary>
    Private Sub triangle25_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_1.MouseUpEvent

        ' Button codes follow the ActiveX convention: 1 is left and 2 is right. The placement checks
        ' below do not run after a right-click.
        If e.button = 2 Then
            ' The right-click path swaps which of the two pieces is visible and raises
            ' triangle25_2 above overlapping controls in the z-order. The piece is not moved.
            triangle25_1.Visible = False
            triangle25_2.Visible = True
            triangle25_2.BringToFront()
            Exit Sub
        End If

        ' Any button code other than 2 falls through to the placement checks, but only code 1
        ' clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are reset on every release. For attempts 1 to 3, trg* records a matched
        ' anchor, trd* a matched side neighbour and trh* a matched neighbour above or below. Later
        ' code reads them to choose the attempt and to decide which rows of the calculation window
        ' are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values of this piece's own g, d and b sides. Each is paired with the value
        ' read from the neighbour side it touches; for example, chiffre1g is paired with chiffre2d
        ' when the piece sits to a neighbour's right.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 9

        ' Attempt 1 places triangle25_1 to the right of a placed piece. Candidates are named
        ' triangle1_2 up to triangle61_6, with even suffixes 2, 4 and 6 only. Because each name
        ' triggers a full walk of Panel1.Controls, this pass makes 183 scans of the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' The walk continues through the rest of the panel after the matching name is
                ' found.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate is an anchor only when it is disabled (as triangle25_1
                        ' becomes once snapped) and its Top is less than socle1.Top minus
                        ' triangle1_1.Height. The neighbour tests further down do not apply this
                        ' height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_4 yields "coul12_4d". couleur_triangle runs for every
                            ' disabled candidate, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: with a candidate at Left 100, Top 200 and a
                            ' release at Left 135, Top 195, the offsets are 135 − 130 = 5 and 195
                            ' − 200 = −5. Both are inside the window, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left + 30) <= 10 And triangle25_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 are accepted on the candidate's d side. Any
                                ' other code within snap range returns the piece to triangle25_2's
                                ' position and ends the handler, so no other candidate or attempt
                                ' is tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The chiffre key mirrors couleur1. The d result is copied
                                    ' into chiffre2d straight away, because later lookups in this
                                    ' handler reuse chiffre.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Copying Top and Left exactly from the anchor is what allows
                                    ' the neighbour tests below to use exact equality instead of a
                                    ' tolerance.
                                    triangle25_1.Top = ctrl.Top
                                    triangle25_1.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed for later
                                    ' scans. The overlap test below therefore has to exclude
                                    ' triangle25_1 by name.
                                    triangle25_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' The second side for attempt 1 is a placed piece exactly 30 px to the right at the same
        ' Top. Its g entry must carry colour 3 or 4; its value goes to chiffre3g and sets trd1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_1.Left + 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour cancels the whole placement, even
                                        ' though the anchor matched. The piece goes back to
                                        ' triangle25_2's position and is enabled again.
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third side for attempt 1 is a placed piece 53 px lower at the same Left. Its h entry
        ' must carry colour 1 or 4; its value goes to chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The offset is again exact: the lower piece must have Top exactly
                                ' equal to this Top + 53. For example, Top 200 requires a
                                ' neighbour at Top 253.
                                If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap test runs whether or not attempt 1 found an anchor. It scans disabled
        ' pieces with odd suffixes 1, 3 and 5. Any piece other than triangle25_1 at exactly the
        ' same Top and Left invalidates the drop, which happens before a calculation window is
        ' opened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test keeps the snapped piece, now disabled and sharing its
                            ' own position, from counting as an overlap.
                            If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                triangle25_1.Enabled = True
                                triangle25_1.Top = triangle25_2.Top
                                triangle25_1.Left = triangle25_2.Left
                                triangle25_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' When attempt 1 succeeds, a calculseul window is built. Row 1 pairs the anchor's
        ' chiffre2d with this piece's g side; rows 2 and 3 are filled only for the neighbours that
        ' matched. Show is non-modal, so the fields are written into the already visible window.
        If trg1 = 1 Then
            Dim form As New calculseul
            form.Show()
            ' operation values 1 to 4 write the signs +, -, x and : respectively. Any other value
            ' leaves the operands and the sign of that row unset.
            If operation = 1 Then
                form.chiffre1.Text = chiffre2d
                form.chiffre2.Text = chiffre1g
                form.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger operand goes first so the difference is not
                ' negative. Example: chiffre2d 3 against chiffre1g 9 shows 9 - 3.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd() lies in [0, 1), Int(2 *
                ' Rnd() + 1) is either 1 or 2, and this picks which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so the larger value is the dividend.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with this piece's d side,
            ' chiffre1d, using the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    form.chiffre3.Text = chiffre3g
                    form.chiffre4.Text = chiffre1d
                    form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with this piece's b side, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    form.chiffre5.Text = chiffre4h
                    form.chiffre6.Text = chiffre1b
                    form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = ":"
                End If
            End If

            ' Rows without a matched neighbour show slashes, and their answer boxes are disabled.
            If trd1 = 0 Then
                form.chiffre3.Text = "/"
                form.chiffre4.Text = "/"
                form.resultat2.Text = "/"
                form.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form.chiffre5.Text = "/"
                form.chiffre6.Text = "/"
                form.resultat3.Text = "/"
                form.resultat3.Enabled = False
            End If


            ' total is disabled only when both extra rows are missing, so a single-row exercise
            ' has no total box.
            If trd1 = 0 And trh1 = 0 Then
                form.total.Text = "/"
                form.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". m1 and m2 are always labelled; m3 to m6 only for the rows that
            ' were filled.
            If chiffremultiple = 1 Then
                form.m1.Text = nombrechiffre & " x"
                form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form.m3.Text = nombrechiffre & " x"
                    form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form.m5.Text = nombrechiffre & " x"
                    form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when attempt 1 found no anchor. It places the piece to the left of a
        ' placed piece, at ctrl.Left − 30, with the same ±10 px window. The candidate's g entry
        ' must carry colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100 and a release at Left 64 give
                                ' 64 − 70 = −6, which is inside the window, so the piece snaps to
                                ' Left 70.
                                If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left - 30) <= 10 And triangle25_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_1.Top = ctrl.Top
                                        triangle25_1.Left = ctrl.Left - 30
                                        triangle25_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The same early return applies as in attempt 1: a colour
                                        ' mismatch in range ends the handler without trying
                                        ' attempt 3.
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The second side for attempt 2 is a piece 30 px further left at the same Top, which
            ' is 60 px left of the anchor. Its d entry needs colour 2 or 4; a match gives
            ' chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third side repeats attempt 1's lower-neighbour test. It writes the same
            ' chiffre4h field and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap test is the same as after attempt 1, now applied to the attempt-2
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 2's window mirrors attempt 1 with the sides swapped. Row 1 pairs chiffre2g
            ' with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim form2 As New calculseul
                form2.Show()
                If operation = 1 Then
                    form2.chiffre1.Text = chiffre2g
                    form2.chiffre2.Text = chiffre1d
                    form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order is randomised the same way as in attempt 1, yielding 1 or
                    ' 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre3.Text = chiffre3d
                        form2.chiffre4.Text = chiffre1g
                        form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                        form2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked and disabled with the same rules as
                ' attempt 1's window.
                If trd2 = 0 Then
                    form2.chiffre3.Text = "/"
                    form2.chiffre4.Text = "/"
                    form2.resultat2.Text = "/"
                    form2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form2.chiffre5.Text = "/"
                    form2.chiffre6.Text = "/"
                    form2.resultat3.Text = "/"
                    form2.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    form2.total.Text = "/"
                    form2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form2.m1.Text = nombrechiffre & " x"
                    form2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form2.m3.Text = nombrechiffre & " x"
                        form2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form2.m5.Text = nombrechiffre & " x"
                        form2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle 3
        'triangle 3
        'triangle 3
        'triangle 3
        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither earlier attempt found an anchor. It places the
            ' piece 53 px above a placed piece at the same Left, and the candidate's h entry must
            ' carry colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the offset from the target Top. Example: with
                                ' a candidate at Top 300 and a release at Top 250, 250 − 300 + 53
                                ' = 3 is inside ±10, so the piece snaps to Top 247.
                                If triangle25_1.Top - ctrl.Top + 53 <= 10 And triangle25_1.Top - ctrl.Top + 53 >= -10 And triangle25_1.Left - ctrl.Left <= 10 And triangle25_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snapped Top, 53 px above the anchor, is the position
                                        ' that the exact neighbour tests of this attempt compare
                                        ' against.
                                        triangle25_1.Top = ctrl.Top - 53
                                        triangle25_1.Left = ctrl.Left
                                        triangle25_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' This side test looks 30 px to the left. The d entry needs colour 2 or 4; a match
            ' stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This side test looks 30 px to the right. The g entry needs colour 1 or 4; a match
            ' stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_1.Left + 30 = ctrl3.Left And triangle25_1.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A mismatch on either side neighbour undoes attempt 3
                                            ' just as in the other attempts.
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap test is the same as before, for the attempt-3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 3's window pairs the anchor's chiffre2h with this piece's b side in row 1,
            ' and chiffre3d with chiffre1g in row 2.
            If trg3 = 1 Then
                Dim form3 As New calculseul
                form3.Show()
                If operation = 1 Then
                    form3.chiffre1.Text = chiffre2h
                    form3.chiffre2.Text = chiffre1b
                    form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The operand order is randomised as in the other windows.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre3.Text = chiffre3d
                        form3.chiffre4.Text = chiffre1g
                        form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre5.Text = chiffre4h
                        form3.chiffre6.Text = chiffre1b
                        form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked and disabled as in the other two windows.
                If trd3 = 0 Then
                    form3.chiffre3.Text = "/"
                    form3.chiffre4.Text = "/"
                    form3.resultat2.Text = "/"
                    form3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form3.chiffre5.Text = "/"
                    form3.chiffre6.Text = "/"
                    form3.resultat3.Text = "/"
                    form3.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    form3.total.Text = "/"
                    form3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form3.m1.Text = nombrechiffre & " x"
                    form3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form3.m3.Text = nombrechiffre & " x"
                        form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form3.m5.Text = nombrechiffre & " x"
                        form3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The placed-piece counter advances once per successful drop. Every early Exit Sub above
        ' bypasses this step, so rejected drops never count. The count is written to
        ' compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt found an anchor, the piece returns to triangle25_2's position and no
        ' calculation window is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_1.Top = triangle25_2.Top
            triangle25_1.Left = triangle25_2.Left
        End If
    End Sub

End Class
