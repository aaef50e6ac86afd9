' Handles the release of the draggable picture triangle41_5 on Panel1, either swapping it for
' triangle41_6 or trying to place it against a piece already on the board. Placement is tried in a
' fixed order of preference: first to the right of a placed piece, then to its left, then above
' it. Each candidate contact is checked in the same order of calls: couleur1 is set,
' couleur_triangle() runs, couleur is tested, then chiffre is set, chiffrage() runs and one of
' chiffreg, chiffred or chiffreh is read. A drop that clashes in colour or lands on an occupied
' spot sends the piece back to triangle41_2's position. A valid placement opens a new calculseul
' form filled with up to three operations built from the touching sides, and bumps the shared
' placement counter.
Imports System.IO.File
Imports System.IO.Ports
Imports System.Data.OleDb
Imports ExcelDataReader


Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Raised by the AxTransPicture control when a mouse button is released over triangle41_5;
    ''' e.button is the released button, 1 for left and 2 for right.
    ''' </summary>
    Private Sub triangle41_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_5.MouseUpEvent
        ' A right-button release hides this piece and shows triangle41_6 in front instead. The
        ' placement checks below do not run for triangle41_5.
        If e.button = 2 Then
            triangle41_5.Visible = False
            triangle41_6.Visible = True
            triangle41_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the shared _mouseDown flag; any other button value except
            ' 2 leaves the flag as it is but still runs the placement checks below.
            _mouseDown = False
        End If
        ' These flags are not declared here, so they outlive this call; clearing them keeps an
        ' earlier drop's result from steering this one. trg*, trd* and trh* record, per branch,
        ' whether the first contact, a side neighbour and a lower neighbour were accepted.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own g, d and b sides; every operation shown later pairs
        ' one of them with the number read from a neighbour's touching side.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 1
        ' Builds each name triangle1_2 … triangle61_6 (even suffixes only, 183 names) and scans
        ' every control in Panel1 for it, so the cost grows with both the name count and the
        ' number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed; this handler disables
                        ' triangle41_5 itself when it snaps, so the flag acts as the placed
                        ' marker. The Top test limits this first contact to pieces lying higher
                        ' than one piece height above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the word "triangle", so for the name
                            ' triangle12_4 couleur1 becomes "coul12_4d", the key for that piece's
                            ' d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance box of ±10 pixels around the spot 30 to the right of the
                            ' candidate, on the same Top. Example: candidate at Left 100, Top 200
                            ' and triangle41_5 released at Left 135, Top 195 gives 135 − 130 = 5
                            ' and 195 − 200 = −5, both inside, so it snaps.
                            If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left + 30) <= 10 And triangle41_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side of the placed piece accepts only colour codes 2 and 4;
                                ' any other value counts as a clash.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage() runs, and chiffred is
                                    ' copied right away because the next chiffrage() call reuses
                                    ' the same result fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact coordinates, which the later
                                    ' neighbour checks depend on since they test for equality, not
                                    ' tolerance. The scan keeps going after a snap, so any later
                                    ' candidate is compared against this new position.
                                    triangle41_5.Top = ctrl.Top
                                    triangle41_5.Left = ctrl.Left + 30
                                    triangle41_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour clash the piece goes back to triangle41_2's
                                    ' position and the handler stops at once, so no form opens and
                                    ' the counter is not touched.
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now set against the right side of a placed piece, this looks for a second
        ' placed piece directly to its right that its own d side would touch.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only: the neighbour must sit exactly 30 pixels to
                                ' the right on the same Top, which holds after the snap above
                                ' aligned the piece to the grid.
                                If triangle41_5.Left + 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                    ' A neighbour's g side accepts colour codes 1 and 4; a clash
                                    ' re-enables the piece and sends it back to triangle41_2's
                                    ' position.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels lower on the same Left, the neighbour that
        ' this piece's b side would touch.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then
                                    ' For an h side every code from 1 to 4 is accepted, so only a
                                    ' value outside that range sends the piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-suffix names triangle1_1 … triangle61_5: if a placed odd
        ' piece sits at exactly the same Top and Left, the drop is undone before any form is
        ' shown, so neither the form nor the counter update below is reached.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle41_5 is itself an odd-suffix name and is disabled once
                            ' snapped, so without the name test it would always match its own
                            ' position and reject every valid drop.
                            If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                triangle41_5.Enabled = True
                                triangle41_5.Top = triangle41_2.Top
                                triangle41_5.Left = triangle41_2.Left
                                ' Enabled is set back to True so the returned piece is again
                                ' treated as not placed by the scans that look for disabled
                                ' controls.
                                triangle41_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted drop opens a new calculseul instance; several of these forms can be open
        ' at the same time, since none is closed here.
        If trg1 = 1 Then
            Dim calcul_seul As New calculseul
            calcul_seul.Show()
            ' Timer2 is started and valide set to "1" before the form fields are filled, so
            ' whatever Timer2 does runs alongside a form that is still being set up in this same
            ' call.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign shown: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first row's numbers and sign as the form sets them.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the answer is never negative.
                ' Example: chiffre2d = 3 and chiffre1g = 5 fail the test, so the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) takes 2 * Rnd() + 1 in the range [1, 3) down to 1 or 2,
                ' giving each operand order an equal chance for multiplication, where order does
                ' not change the product.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same ordering rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"

            End If
            ' The second row pairs the right neighbour's g number with this piece's own d number,
            ' and is filled only when that neighbour was accepted.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"

                End If

            End If
            ' The third row pairs the lower neighbour's h number with this piece's own b number,
            ' using the same sign and ordering rules as the first row.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4h
                    calcul_seul.chiffre6.Text = chiffre1b
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = ":"

                End If

            End If
            ' A missing side neighbour leaves row two unused: its numbers and result show "/" and
            ' the result field is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If
            ' Same for a missing lower neighbour, which blanks and disables row three.
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' The total field is blanked and disabled only when both extra rows are unused,
            ' leaving a single operation to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each number in use gets a prefix of nombrechiffre
            ' followed by " x"; the m labels of unused rows are left untouched.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Tried only when no right-side snap happened: now the piece may go against the left side
        ' of a placed piece, using that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance box of ±10 pixels around the spot 30 to the left of
                                ' the candidate. Example: candidate at Left 100, Top 200 and the
                                ' piece at Left 62, Top 208 gives 62 − 70 = −8 and 8, both inside,
                                ' so it snaps to Left 70, Top 200.
                                If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left - 30) <= 10 And triangle41_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_5.Top = ctrl.Top
                                        triangle41_5.Left = ctrl.Left - 30
                                        triangle41_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, on a snap to the left
                                        ' of a placed piece; nothing in this handler clears it.
                                        gauche = 1

                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-side snap, looks for another placed piece exactly 30 pixels further
            ' left on the same Top, whose d side must be 2 or 4 to touch this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check repeats the first branch's rule: exactly 53 lower, same
            ' Left, any colour from 1 to 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated here because this branch moves the piece to a new
            ' spot; the same self-exclusion on the name applies.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this branch the first row pairs the placed piece's g number (chiffre2g) with this
            ' piece's own d number, the opposite sides to the first branch.
            If trg2 = 1 Then
                Dim calcul_seul2 As New calculseul
                calcul_seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul_seul2.chiffre1.Text = chiffre2g
                    calcul_seul2.chiffre2.Text = chiffre1d
                    calcul_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = ":"

                End If
                ' The side row now pairs the left neighbour's d number (chiffre3d) with this
                ' piece's own g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul2.chiffre3.Text = chiffre3d
                        calcul_seul2.chiffre4.Text = chiffre1g
                        calcul_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = ":"
                    End If
                End If
                ' Lower-neighbour row, built the same way as in the first branch from chiffre4h
                ' and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul2.chiffre5.Text = chiffre4h
                        calcul_seul2.chiffre6.Text = chiffre1b
                        calcul_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul2.chiffre5.Text = chiffre4h
                            calcul_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1b
                            calcul_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled as in the first branch so the form only
                ' asks for what was built.
                If trd2 = 0 Then
                    calcul_seul2.chiffre3.Text = "/"
                    calcul_seul2.chiffre4.Text = "/"
                    calcul_seul2.resultat2.Text = "/"
                    calcul_seul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul2.chiffre5.Text = "/"
                    calcul_seul2.chiffre6.Text = "/"
                    calcul_seul2.resultat3.Text = "/"
                    calcul_seul2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul2.total.Text = "/"
                    calcul_seul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul_seul2.m1.Text = nombrechiffre & " x"
                    calcul_seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul2.m3.Text = nombrechiffre & " x"
                        calcul_seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul2.m5.Text = nombrechiffre & " x"
                        calcul_seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Last choice, tried only when neither side snap happened: the piece may go directly above
        ' a placed piece, read through that piece's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is (piece Top − candidate Top + 53) within ±10 and Left
                                ' within ±10. Example: candidate at Top 300, Left 100 and the
                                ' piece at Top 250, Left 96 gives 250 − 300 + 53 = 3 and −4, both
                                ' inside, so it snaps to Top 247, Left 100.
                                If triangle41_5.Top - ctrl.Top + 53 <= 10 And triangle41_5.Top - ctrl.Top + 53 >= -10 And triangle41_5.Left - ctrl.Left <= 10 And triangle41_5.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 is accepted at this contact, as in the
                                    ' other h-side checks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle41_5.Top = ctrl.Top - 53
                                        triangle41_5.Left = ctrl.Left
                                        triangle41_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an upward snap, a placed piece exactly 30 to the left whose d side is 2 or 4
            ' fills chiffre3d and marks the side row as used.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 to the right whose g side is 1 or 4 runs chiffrage() and
            ' copies chiffreg into chiffre3g, and also sets trd3; a clash re-enables the piece and
            ' returns it to triangle41_2's position.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_5.Left + 30 = ctrl3.Left And triangle41_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Overlap check once more for the position reached by the upward snap; a match undoes
            ' the drop before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the first row pairs the lower piece's h number (chiffre2h) with this piece's
            ' own b number.
            If trg3 = 1 Then
                Dim calcul_seul3 As New calculseul
                calcul_seul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul_seul3.chiffre1.Text = chiffre2h
                    calcul_seul3.chiffre2.Text = chiffre1b
                    calcul_seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_seul3.chiffre1.Text = chiffre2h
                        calcul_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1b
                        calcul_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul3.signe1.Text = ":"

                End If
                ' The side row in this branch is built from chiffre3d and this piece's own g
                ' number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre3.Text = chiffre3d
                        calcul_seul3.chiffre4.Text = chiffre1g
                        calcul_seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre5.Text = chiffre4h
                        calcul_seul3.chiffre6.Text = chiffre1b
                        calcul_seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_seul3.chiffre5.Text = chiffre4h
                            calcul_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1b
                            calcul_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul_seul3.chiffre3.Text = "/"
                    calcul_seul3.chiffre4.Text = "/"
                    calcul_seul3.resultat2.Text = "/"
                    calcul_seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul3.chiffre5.Text = "/"
                    calcul_seul3.chiffre6.Text = "/"
                    calcul_seul3.resultat3.Text = "/"
                    calcul_seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul3.total.Text = "/"
                    calcul_seul3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcul_seul3.m1.Text = nombrechiffre & " x"
                    calcul_seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul3.m3.Text = nombrechiffre & " x"
                        calcul_seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul3.m5.Text = nombrechiffre & " x"
                        calcul_seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any accepted first contact from any of the three branches counts once, and the total is
        ' shown in compteur; the rejection paths above return earlier, so they never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' A drop near no placed piece falls through all three branches and goes back to
        ' triangle41_2's position; Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle41_5.Top = triangle41_2.Top
            triangle41_5.Left = triangle41_2.Left
        End If
    End Sub
End Class
