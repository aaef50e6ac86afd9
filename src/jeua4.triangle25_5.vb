' Handles the drop of the draggable piece triangle25_5 on Panel1. It tries to fit the piece next
' to a piece already placed there, then opens a calculseul form with sums built from the matching
' edges. Up to three positions are tried in a fixed order: 30 px right of a target, 30 px left of
' it, then 53 px above it. A later position is tried only when the earlier ones found no target.
' Each attach uses shared fields: couleur1 then couleur_triangle then couleur for colours, chiffre
' then chiffrage then chiffreg, chiffred or chiffreh for numbers, and operation for the sign. A
' colour mismatch or an overlap sends the piece back to triangle25_2's position, while a success
' disables the piece and raises compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Any Exit Sub below leaves the tr flags and any snapped position as they stand at that
    ''' moment, so the counter update and the final return at the end are reached only when no step
    ''' exits early.
    ''' </summary>
    Private Sub triangle25_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_5.MouseUpEvent

        ' One form variable per placement branch; branch two runs only if branch one found no
        ' target and branch three only if neither did, so at most one calculseul form opens per
        ' mouse-up.
        Dim f1 As calculseul
        Dim f2 As calculseul
        Dim f3 As calculseul
        ' The right button hides this piece and shows triangle25_6 on top in its place. The
        ' placement checks below do not run for triangle25_5.
        If e.button = 2 Then
            triangle25_5.Visible = False
            triangle25_6.Visible = True
            triangle25_6.BringToFront()
            Exit Sub
        End If
        ' Buttons other than 1 and 2 skip this but still run the placement logic below, leaving
        ' _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every drop: trg1-3 record which branch attached the piece,
        ' trd1-3 a side neighbour match and trh1-3 a neighbour-below match, and the form sections
        ' below are filled from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own fixed numbers. chiffre1g is paired with a neighbour's d value
        ' on its left, chiffre1d with a neighbour's g value on its right, and chiffre1b with the h
        ' value of a piece 53 px below.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 9

        ' Builds 61 x 3 candidate names with suffix 2, 4 or 6 and compares each against every
        ' control in Panel1. Only these even-suffix pieces can serve as attach targets.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already placed. Targets must also sit higher
                        ' than socle1's top minus one piece height; the neighbour scans further
                        ' down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 keeps the text after "triangle". For example,
                            ' triangle12_4 gives the key coul12_4d.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 must be set before this call, and couleur is read only
                            ' after it, so these three steps cannot be reordered.
                            couleur_triangle()
                            ' The drop point must fall within 10 px on each axis of the spot 30 px
                            ' right of the target. For a target at Left 100, Top 200, a drop at
                            ' Left 137, Top 195 passes (7 and -5), but Left 141 fails (11).
                            If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left + 30) <= 10 And triangle25_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 3 and 4 are accepted here. Any other colour in range
                                ' sends the piece to triangle25_2's spot and ends the handler at
                                ' once, even if later names were never checked.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre has to hold the key before chiffrage runs; its
                                    ' result is read from chiffred on the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour checks use plain equality with offsets of 30 and
                                    ' 53.
                                    triangle25_5.Top = ctrl.Top
                                    triangle25_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. This is the same state
                                    ' the scans test on other pieces, and it also makes the
                                    ' overlap check below meet the piece itself.
                                    triangle25_5.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a second placed piece exactly 30 px to the right, using its g key against this
        ' piece's chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Unlike the attach test, this match needs exact equality with no
                                ' tolerance.
                                If triangle25_5.Left + 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        ' The piece was disabled when it attached above, so it is
                                        ' re-enabled before returning to triangle25_2's spot.
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Looks for a placed piece exactly 53 px lower in the same column; its h key needs colour
        ' 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap veto. Any placed piece with suffix 1, 3 or 5 at exactly the same Top and Left
        ' sends this piece back and stops. This runs even when nothing attached.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle25_5 itself has an odd
                            ' suffix and is disabled once snapped, so without it the piece would
                            ' always match itself.
                            If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                triangle25_5.Enabled = True
                                triangle25_5.Top = triangle25_2.Top
                                triangle25_5.Left = triangle25_2.Left
                                triangle25_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then

            f1 = New calculseul()
            f1.Show()
            ' operation 1 to 4 selects the sign shown in signe1: plus, minus, times or divide.
            If operation = 1 Then
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first; when the two values are
                ' equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0,1), so the expression is always 1 or 2; for example, Rnd 0.73 gives
                ' Int(2.46) = 2, which shows the piece's own number first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g

                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If
                f1.signe1.Text = "x"


            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour matched, pairing chiffre3g
            ' with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d

                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b

                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If
                    f1.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour show "/" and have their result field disabled, so
            ' only real pairs can be answered.
            If trd1 = 0 Then
                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False
            End If
            ' The total is disabled only when the first row is the sole pair.
            If trd1 = 0 And trh1 = 0 Then
                f1.total.Text = "/"
                f1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every row that has numbers gets the nombrechiffre prefix
            ' label.
            If chiffremultiple = 1 Then
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If


            End If


        End If

        ' Second attempt, the mirror of the first: the piece goes 30 px left of a target and uses
        ' the target's g key, which needs colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same plus or minus 10 px window, centred on ctrl.Left - 30.
                                ' For a target at Left 100, drops between Left 60 and 80 pass.
                                If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left - 30) <= 10 And triangle25_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_5.Top = ctrl.Top
                                        triangle25_5.Left = ctrl.Left - 30
                                        triangle25_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour now lies exactly 30 px to the left; its d key is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same as in the first branch, because the vertical
            ' geometry does not change.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap veto as in the first branch, now applied to the left-attached
            ' position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                    triangle25_5.Enabled = True
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form two pairs chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in row
            ' two and chiffre4h with chiffre1b in row three.
            If trg2 = 1 Then

                f2 = New calculseul()
                f2.Show()
                If operation = 1 Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction and division the larger value goes first; equal values put
                    ' chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d

                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g

                    End If
                    f2.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = ":"
                End If
                ' Row two exists only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g

                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = ":"
                    End If
                End If
                ' Row three exists only when the piece below matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                        f2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b

                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If
                        f2.signe3.Text = ":"
                    End If
                End If
                ' "/" placeholders and the disabled result fields mark missing pairs, as in form
                ' one.
                If trd2 = 0 Then
                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f2.total.Text = "/"
                    f2.total.Enabled = False
                End If
                ' The prefix labels follow the same row rules as form one.
                If chiffremultiple = 1 Then
                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If


        ' Third attempt, reached only when neither side placement found a target: the piece goes
        ' 53 px above a target and uses the target's h key, which needs colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 measures the gap to the spot above the target. For a
                                ' target at Top 300 the aim is 247, and a drop at Top 252 gives
                                ' 252 - 300 + 53 = 5, which passes.
                                If triangle25_5.Top - ctrl.Top + 53 <= 10 And triangle25_5.Top - ctrl.Top + 53 >= -10 And triangle25_5.Left - ctrl.Left <= 10 And triangle25_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle25_5.Top = ctrl.Top - 53
                                        triangle25_5.Left = ctrl.Left
                                        triangle25_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' A side neighbour exactly 30 px to the left, with colour 3 or 4 on its d key, sets
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' A neighbour exactly 30 px to the right, with colour 1 or 4 on its g key, sets the
            ' same trd3 flag and stores its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle25_5.Left + 30 = ctrl3.Left And triangle25_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' The same overlap veto as in the other branches, applied to the position above.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                    triangle25_5.Enabled = True
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form three's first row pairs the target's chiffre2h with chiffre1b.
            If trg3 = 1 Then

                f3 = New calculseul()
                f3.Show()
                If operation = 1 Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                    f3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b

                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If
                    f3.signe1.Text = ":"
                End If
                ' Row two is filled when trd3 is 1, pairing chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g

                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1, which is cleared at the top of this
                ' handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                        f3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b

                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If
                        f3.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs get "/" and disabled result fields, as in the other forms.
                If trd3 = 0 Then
                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f3.total.Text = "/"
                    f3.total.Enabled = False
                End If
                ' The prefix labels follow the same row rules as the other forms.
                If chiffremultiple = 1 Then
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If


        ' The counter goes up by exactly one per successful attach, whichever branch made it, and
        ' compteur displays the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no branch found a target in range, the piece returns to triangle25_2's position; its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle25_5.Top = triangle25_2.Top
            triangle25_5.Left = triangle25_2.Left
        End If
    End Sub
End Class
