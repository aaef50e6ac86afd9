' Handles the release of the dragged piece triangle32_5 over Panel1. It decides whether the piece
' lands beside placed pieces whose colours match and, if so, opens a calculseul form holding
' arithmetic built from their numbers. Three placements are tried in turn: to the right of a
' placed piece, then to its left, then above it. Each placement snaps within a 10-pixel tolerance,
' then checks for exact neighbours on other sides, then rejects the drop if a placed odd-suffix
' piece already fills the spot. Neighbour data comes from setting couleur1 or chiffre and then
' calling couleur_triangle or chiffrage, whose results are read from couleur, chiffred, chiffreg
' or chiffreh. A drop that is rejected or matches nothing puts the piece back at triangle32_2's
' position.
Imports System.Runtime.InteropServices


Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every scan below finds pieces in Panel1 by name, so pieces must keep the
    ''' "triangle&lt;row&gt;_&lt;suffix&gt;" naming to be seen. Rows 1 to 61 are searched, and no
    ''' others.
    ''' </summary>
    Private Sub triangle32_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_5.MouseUpEvent
        ' calc is used by the right-of and left-of placements and calcm only by the placement
        ' above a piece. Each successful drop creates and shows a new calculseul form.
        Dim calc, calcm As calculseul

        ' A right-click hides 32_5 and shows 32_6 on top. The snap logic below does not run for 32_5
        ' during this same release.
        If e.button = 2 Then
            triangle32_5.Visible = False
            triangle32_6.Visible = True
            triangle32_6.BringToFront()
            Exit Sub
        End If

        ' A left release ends the drag. The placement checks below run for any button but the right
        ' one.
        If e.button = 1 Then
            ' No other button changes _mouseDown, so a release of a button other than 1 or 2 runs
            ' the placement with the drag flag left as it was.
            _mouseDown = False

        End If

        ' The tr flags record what each attempt found. g marks the snap itself, d a side neighbour
        ' in the same row and h a piece below. Suffix 1 is the right-of attempt, 2 the left-of
        ' attempt and 3 the attempt above. They are cleared on every release because later
        ' branches test them to choose which attempt runs.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values paired with a neighbour's number: g with a piece on the left, d
        ' with one on the right, b with one below or above. This handler sets them to 1 at its
        ' start, so the second operand of each row is 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1

        ' Attempt 1 snaps the piece to the right of a placed piece. Candidate names run from
        ' triangle1_2 to triangle61_6 with even suffixes only, which is 183 names. Panel1 is
        ' scanned in full for each name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled piece counts as placed. A target must also sit higher than
                        ' socle1's top by more than triangle1_1's height. For example, with
                        ' socle1.Top at 500 and a height of 53, only pieces with Top under 447
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle31_4 yields "coul31_4d". Going by the geometry of the
                            ' checks, the last letter names the target's side: d for its right, g
                            ' for its left, h for its top. couleur is read right after the call,
                            ' so couleur1 must be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The drop point must lie within 10 pixels of the slot 30 pixels right
                            ' of the target, at the same height. For example, a target at Left
                            ' 200, Top 100 and a piece at Left 235, Top 95 give differences of 5
                            ' and -5, so the piece snaps to Left 230, Top 100.
                            If (triangle32_5.Top - ctrl.Top <= 10 And triangle32_5.Top - ctrl.Top >= -10) And (triangle32_5.Left - (ctrl.Left + 30) <= 10 And triangle32_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d side accepts colour 3 or 4, a g side accepts 1 or 4 and an h
                                ' side accepts 2 or 4. Colour 4 therefore fits any side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its name from chiffre, not from couleur1, so
                                    ' chiffre is set to the same string first. The result for this
                                    ' side is read from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap is exact, and disabling the piece marks it as
                                    ' placed. The scan carries on, so later candidates are tested
                                    ' against this new position and can move the piece again.
                                    triangle32_5.Top = ctrl.Top
                                    triangle32_5.Left = ctrl.Left + 30
                                    triangle32_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A target in reach but of the wrong colour sends the piece
                                    ' back to triangle32_2's spot and ends the handler. The
                                    ' counter is not changed.
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next


        Next
        ' Once the piece has snapped, look for a placed piece exactly one slot further right. No
        ' height filter against socle1 applies to neighbours.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality is required here: Left must be exactly 30 more
                                ' and Top identical, with no 10-pixel tolerance.
                                If triangle32_5.Left + 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                    ' The right neighbour's left side must be 1 or 4. Any other
                                    ' colour undoes the whole drop, re-enables the piece and
                                    ' leaves before any form opens.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Look for a placed piece exactly 53 pixels below at the same Left. Its top side must be 2
        ' or 4, and its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If

        ' This check rejects a drop onto a spot already taken. A disabled piece with suffix 1, 3
        ' or 5 at exactly the same Top and Left sends the piece back. The check runs even when no
        ' snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle32_5 has suffix 5 and is disabled after a snap, so without
                            ' the name exclusion every snapped drop would match itself and be
                            ' rejected.
                            If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                triangle32_5.Enabled = True
                                triangle32_5.Top = triangle32_2.Top
                                triangle32_5.Left = triangle32_2.Left
                                triangle32_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' The right-of placement succeeded. A new calculseul is shown, Timer2 is started and
        ' valide is set to 1 before the rows are written.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()
            Timer2.Enabled = True
            valide.Text = 1

            ' operation selects the sign. 1 adds in a fixed order, 2 and 4 put the larger value
            ' first, and 3 picks the order at random. Any other value leaves row 1's operands and
            ' sign as the form created them.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d 7 and chiffre1g 1 show 7 - 1. On a tie the Else branch
                ' runs, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with about even odds. Randomize with no argument reseeds from the system timer
                ' on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = ":"
            End If
            ' Row 2 appears only when the right neighbour was found. It pairs that neighbour's
            ' chiffre3g with chiffre1d, using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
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
            ' Row 3 pairs the lower piece's chiffre4h with chiffre1b. The larger-first and
            ' random-order rules are the same as in rows 1 and 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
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

            ' A missing right neighbour gives row 2 "/" in each field and disables resultat2.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            ' A missing lower neighbour does the same to row 3 and resultat3.
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            ' With neither extra row, total is disabled as well, and only row 1 stays active.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x",
            ' so a nombrechiffre of 3 shows "3 x". Labels are set only for rows that were filled.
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
        ' Attempt 2 runs only when attempt 1 did not snap. It places the piece 30 pixels left of a
        ' placed piece and checks that piece's g side for colour 1 or 4.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For example, a target at Left 200, Top 100 and a piece at Left
                                ' 165, Top 104 give 165 - 170 = -5 and 4. Both are within 10, so
                                ' the piece moves to Left 170, Top 100.
                                If (triangle32_5.Top - ctrl.Top <= 10 And triangle32_5.Top - ctrl.Top >= -10) And (triangle32_5.Left - (ctrl.Left - 30) <= 10 And triangle32_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_5.Top = ctrl.Top
                                        triangle32_5.Left = ctrl.Left - 30
                                        triangle32_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and the handler
                                        ' never clears it, so it keeps its value across later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' After the snap, a placed piece exactly one slot further left must show 3 or 4 on its
            ' d side. Its number becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' The exact offset is -30 here, the mirror of attempt 1's +30,
                                    ' because the search goes on to the left of the newly placed
                                    ' piece.
                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The check below the piece works as in attempt 1 and sets chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' This overlap check is the same as in attempt 1 and runs even if attempt 2 found no
            ' target.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next


            ' The left-of placement succeeded. The form is filled as in attempt 1, but with the
            ' sides swapped.
            If trg2 = 1 Then
                calc = New calculseul
                calc.Show()
                Timer2.Enabled = True
                valide.Text = 1


                ' Row 1 pairs the target's chiffre2g with chiffre1d. For example, with operation
                ' 2, chiffre2g 5 and chiffre1d 1, the row reads 5 - 1.
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d

                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Row 3 is identical to attempt 1's and uses chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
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

                ' Rows with no neighbour are blanked with "/" and their result boxes are disabled,
                ' as in attempt 1.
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

                ' The multiplier labels follow the same rule as attempt 1, using this attempt's
                ' trd2 and trh2.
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
        ' Attempt 3 runs only after both side snaps failed. It places the piece directly above a
        ' placed one, 53 pixels higher at the same Left, and checks the target's h side for colour
        ' 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Adding 53 compares the piece's Top with the slot above the
                                ' target. For example, a target at Top 300, Left 200 and a piece
                                ' at Top 250, Left 195 give 250 - 300 + 53 = 3 and -5. The piece
                                ' moves to Top 247, Left 200.
                                If (triangle32_5.Top - ctrl.Top + 53 <= 10 And triangle32_5.Top - ctrl.Top + 53 >= -10) And (triangle32_5.Left - ctrl.Left <= 10 And triangle32_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle32_5.Top = ctrl.Top - 53
                                        triangle32_5.Left = ctrl.Left
                                        triangle32_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' Side neighbours of the newly placed piece are checked in its own row. The first is
            ' exactly 30 pixels to the left, whose d side must be 3 or 4 and whose number goes to
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' As with every neighbour check, the match needs exact
                                    ' coordinates, not the 10-pixel tolerance.
                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' The second is exactly 30 pixels to the right, whose g side must be 1 or 4 and whose
            ' number goes to chiffre3g. Both side checks set trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle32_5.Left + 30 = ctrl3.Left And triangle32_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next

            End If


            ' The same overlap check runs again before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next


                Next

            Next

            ' This path fills calcm instead of calc.
            If trg3 = 1 Then
                calcm = New calculseul
                calcm.Show()
                Timer2.Enabled = True
                valide.Text = 1

                ' Row 1 pairs the lower piece's chiffre2h with chiffre1b. With operation 1,
                ' chiffre2h 6 and chiffre1b 1, it reads 6 + 1.
                If operation = 1 Then
                    calcm.chiffre1.Text = chiffre2h
                    calcm.chiffre2.Text = chiffre1b
                    calcm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcm.chiffre1.Text = chiffre2h
                        calcm.chiffre2.Text = chiffre1b
                    Else
                        calcm.chiffre1.Text = chiffre1b
                        calcm.chiffre2.Text = chiffre2h

                    End If
                    calcm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcm.chiffre1.Text = chiffre2h
                        calcm.chiffre2.Text = chiffre1b
                    Else
                        calcm.chiffre1.Text = chiffre1b
                        calcm.chiffre2.Text = chiffre2h
                    End If
                    calcm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcm.chiffre1.Text = chiffre2h
                        calcm.chiffre2.Text = chiffre1b
                    Else
                        calcm.chiffre1.Text = chiffre1b
                        calcm.chiffre2.Text = chiffre2h

                    End If
                    calcm.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcm.chiffre3.Text = chiffre3d
                        calcm.chiffre4.Text = chiffre1g
                        calcm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcm.chiffre3.Text = chiffre3d
                            calcm.chiffre4.Text = chiffre1g
                        Else
                            calcm.chiffre3.Text = chiffre1g
                            calcm.chiffre4.Text = chiffre3d

                        End If
                        calcm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcm.chiffre3.Text = chiffre3d
                            calcm.chiffre4.Text = chiffre1g
                        Else
                            calcm.chiffre3.Text = chiffre1g
                            calcm.chiffre4.Text = chiffre3d
                        End If
                        calcm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcm.chiffre3.Text = chiffre3d
                            calcm.chiffre4.Text = chiffre1g
                        Else
                            calcm.chiffre3.Text = chiffre1g
                            calcm.chiffre4.Text = chiffre3d

                        End If
                        calcm.signe2.Text = ":"
                    End If
                End If
                ' Row 3 depends on trh3, which was cleared at the start of the handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcm.chiffre5.Text = chiffre4h
                        calcm.chiffre6.Text = chiffre1b
                        calcm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcm.chiffre5.Text = chiffre4h
                            calcm.chiffre6.Text = chiffre1b
                        Else
                            calcm.chiffre5.Text = chiffre1b
                            calcm.chiffre6.Text = chiffre4h

                        End If
                        calcm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcm.chiffre5.Text = chiffre4h
                            calcm.chiffre6.Text = chiffre1b
                        Else
                            calcm.chiffre5.Text = chiffre1b
                            calcm.chiffre6.Text = chiffre4h
                        End If
                        calcm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcm.chiffre5.Text = chiffre4h
                            calcm.chiffre6.Text = chiffre1b
                        Else
                            calcm.chiffre5.Text = chiffre1b
                            calcm.chiffre6.Text = chiffre4h
                        End If
                        calcm.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked and their result boxes are disabled, and total is
                ' disabled when both are missing, as in the other attempts.
                If trd3 = 0 Then
                    calcm.chiffre3.Text = "/"
                    calcm.chiffre4.Text = "/"
                    calcm.resultat2.Text = "/"
                    calcm.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcm.chiffre5.Text = "/"
                    calcm.chiffre6.Text = "/"
                    calcm.resultat3.Text = "/"
                    calcm.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcm.total.Text = "/"
                    calcm.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcm.m1.Text = nombrechiffre & " x"
                    calcm.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcm.m3.Text = nombrechiffre & " x"
                        calcm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcm.m5.Text = nombrechiffre & " x"
                        calcm.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If
        ' The counter goes up only for a drop that snapped in some attempt and got this far. A
        ' drop rejected by a colour or overlap check has already left the handler and is not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt snapped, so the piece returns to triangle32_2's position. This covers drops
        ' that landed near nothing.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_5.Top = triangle32_2.Top
            triangle32_5.Left = triangle32_2.Left
        End If

    End Sub

End Class
