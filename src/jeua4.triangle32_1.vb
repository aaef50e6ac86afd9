' Handles the release of the draggable piece triangle32_1 on the board panel by trying to snap it
' into a slot next to a piece already disabled there: first to that piece's right, then to its
' left, then above it. Each attempt runs only if the earlier ones did not snap. After a snap, the
' piece's other edges are checked against further disabled pieces at exact offsets. Edge colours
' and numbers are looked up by building a name into couleur1 or chiffre and calling
' couleur_triangle or chiffrage, which report back through the shared fields couleur, chiffreg,
' chiffred and chiffreh. A successful attempt opens a new calculseul form with one arithmetic row
' per matching edge and raises the counter shown in compteur. A rejected or overlapping drop puts
' the piece back at triangle32_2's position and leaves the handler at once.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle32_1. The trg, trd and trh flags record which edges
    ''' matched during this release, and the blocks at the end read them to choose between counting
    ''' a placement and sending the piece back. Every rejection path below copies triangle32_2's Top
    ''' and Left into triangle32_1 and returns, so nothing after a rejection runs, including the
    ''' counter update.
    ''' </summary>
    Private Sub triangle32_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_1.MouseUpEvent
        ' Right button hides this piece and brings triangle32_2 to the front. The drop checks below
        ' do not run afterwards, because the handler leaves here.
        If e.button = 2 Then
            triangle32_1.Visible = False
            triangle32_2.Visible = True
            triangle32_2.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 reaches the drop checks, but only button 1 clears _mouseDown, so
        ' a middle-button release still runs placement and leaves the drag flag as it was.
        If e.button = 1 Then
            _mouseDown = False 'Stop triangle moving
        End If

        ' All nine flags are cleared on every release because they are shared fields; values left
        ' over from an earlier drop would otherwise make the later blocks open a form or count a
        ' placement that did not happen now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers are fixed at 1 here and serve as the second operand of each
        ' form row: chiffre1g pairs with a right-hand target's d number, chiffre1d with a
        ' left-hand one's g number, and chiffre1b with the h number of the piece below.
        chiffre1g = 1 'Esthetic
        chiffre1d = 1
        chiffre1b = 1
        ' First attempt: find a disabled piece whose right side the dragged piece was dropped
        ' against. A name is built for every index 1 to 61 with suffixes 2, 4 and 6 (a = 5, b = 4
        ' gives triangle5_4), and the whole Panel1 control list is scanned once per name, so this
        ' pass makes 183 scans.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    ' A candidate must carry exactly that name, be disabled (the state a snapped
                    ' piece is left in, as in the assignment to Enabled further down) and have its
                    ' Top above socle1.Top minus one piece height.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from character 9 drops the eight letters of "triangle", so
                        ' triangle5_4 becomes coul5_4d; the trailing letter picks which edge of
                        ' that piece couleur_triangle reads into couleur.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'Color of the triangle moved
                        couleur_triangle() 'Deciphering the color
                        ' The tolerance window is 10 pixels either way around the slot at the
                        ' target's Top and 30 pixels to the right of its Left. Example: a target
                        ' at Left 100, Top 200 and a drop at Left 135, Top 195 give differences of
                        ' 5 and -5, both inside the window, so the piece snaps to Left 130, Top
                        ' 200.
                        If triangle32_1.Top - (ctrl.Top) <= 10 And triangle32_1.Top - (ctrl.Top) >= -10 And triangle32_1.Left - (ctrl.Left + 30) <= 10 And triangle32_1.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only colour codes 2 and 4 on the target's d edge are accepted; any
                            ' other code on a target inside the window rejects the whole drop.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'Color of the objective triangle
                                chiffrage() 'Deciphering the color
                                ' chiffrage leaves its result in the shared chiffred, so the value
                                ' is copied to chiffre2d before a later lookup can overwrite it.
                                chiffre2d = chiffred
                                ' Snapping to exact coordinates matters beyond looks: the
                                ' neighbour checks that follow use = rather than a tolerance, so
                                ' they only find pieces at exactly 30 or 53 pixels from this spot.
                                triangle32_1.Top = ctrl.Top 'Esthetic
                                triangle32_1.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed. This is why the overlap
                                ' scan below has to skip triangle32_1 by name, and why each later
                                ' rejection sets Enabled back to True.
                                triangle32_1.Enabled = False
                                trg1 = 1 'Controlling array
                            Else
                                ' A wrong colour on a target in range ends the handler with the
                                ' piece back at triangle32_2's position; no flag is set and the
                                ' counter is not changed.
                                triangle32_1.Top = triangle32_2.Top
                                triangle32_1.Left = triangle32_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second step of the first attempt, run only after a snap: look for a disabled piece
        ' exactly 30 pixels to the right on the same row, whose g edge then faces the piece's d
        ' edge.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' Unlike the first pass, this neighbour search does not apply the socle1
                    ' height limit; being disabled is enough.
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The comparison is exact: with the piece snapped at Left 130, Top
                                ' 200, only a piece at Left 160, Top 200 qualifies.
                                If triangle32_1.Left + 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 are accepted on the neighbour's g edge; its
                                    ' number goes to chiffre3g, and trd1 turns on the second row
                                    ' of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap: the piece
                                        ' returns to triangle32_2's position and is re-enabled so
                                        ' it can be dragged again.
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third step: a disabled piece exactly 53 pixels lower at the same Left, read on its h
        ' edge. Codes 1 and 4 are accepted, and a match fills chiffre4h and sets trh1 for the
        ' third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, a piece at Top 200, Left 130 matches only a piece
                                ' at Top 253, Left 130.
                                If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: suffixes 1, 3 and 5 name the other set of pieces, and any disabled one
        ' sitting at exactly the piece's Top and Left rejects the drop, even after the edge checks
        ' passed. It runs whether or not this attempt snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle32_1 itself has suffix 1 and is disabled after a snap, so it
                            ' is excluded by name; otherwise it would match its own position.
                            If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_1" Then
                                triangle32_1.Enabled = True
                                triangle32_1.Top = triangle32_2.Top
                                triangle32_1.Left = triangle32_2.Left
                                triangle32_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap in the first attempt opens a form. A new calculseul instance is shown for
        ' each successful drop, and its rows are filled after Show.
        If trg1 = 1 Then
            Dim calc1 As New calculseul
            calc1.Show()
            If operation = 1 Then 'If it's a sum
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then 'If it's a substraction
                ' For subtraction the larger number is written first, so the result shown is not
                ' negative; chiffre2d = 3 and chiffre1g = 7 display 7 - 3. Equal values take the
                ' Else branch, which looks the same.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then 'If it's a multiplication
                Randomize() 'Authorize randomisation
                ' Rnd returns a value in [0, 1), so Rnd * 2 + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal chance. This only decides which factor is printed first, since the
                ' product is the same either way.
                mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then 'If it's a division
                ' Division also puts the larger number first; for example, 2 and 8 display as 8 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g number with the piece's own d number, using the
            ' same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() 'Authorize randomisation
                    mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's h number with the piece's own bottom number
            ' chiffre1b, with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = ":"
                End If
            End If

            ' Rows without a matching neighbour show "/" and have their result box disabled, so
            ' only rows backed by a real edge match can be filled in.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are inactive; a drop with a
            ' right-hand neighbour but none below keeps total enabled.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each active row get nombrechiffre
            ' followed by " x"; the m labels of inactive rows keep their text.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the first did not snap: the piece is tried on the left
        ' side of a disabled piece, matching that piece's g edge against codes 3 and 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'Color of the triangle moved
                            couleur_triangle() 'Deciphering the color
                            ' The same 10-pixel window, now centred on ctrl.Left - 30: a target at
                            ' Left 100, Top 200 accepts drops with Left 60 to 80 and Top 190 to
                            ' 210.
                            If triangle32_1.Top - (ctrl.Top) <= 10 And triangle32_1.Top - (ctrl.Top) >= -10 And triangle32_1.Left - (ctrl.Left - 30) <= 10 And triangle32_1.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'Color of the objective triangle
                                    chiffrage() 'Deciphering the color
                                    chiffre2g = chiffreg
                                    triangle32_1.Top = ctrl.Top 'Esthetic
                                    ' The exact snap to 30 pixels left of the target lines the
                                    ' piece up for the equality checks that follow.
                                    triangle32_1.Left = ctrl.Left - 30
                                    triangle32_1.Enabled = False
                                    trg2 = 1 'Controlling array
                                    ' gauche is set only on this attempt, and this handler never
                                    ' clears it.
                                    gauche = 1
                                Else
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-side snap the target is on the right, so the side check looks 30 pixels
            ' to the left for a d edge with codes 2 or 4, filling chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check repeats the first attempt's: 53 pixels down, h edge, codes
            ' 1 or 4, stored in chiffre4h with trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs again because the piece may now sit at a new snapped spot.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second attempt: row 1 pairs the target's g number chiffre2g with the
            ' piece's own d number, and row 2 pairs the left neighbour's d number chiffre3d with
            ' the piece's g number.
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                If operation = 1 Then 'If it's a sum
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then 'If it's a substraction
                    ' For example, chiffre2g = 9 and chiffre1d = 1 display 9 - 1, while the
                    ' reverse values display the same.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() 'Authorize randomisation
                    mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If

                ' Row 2 is filled only if the left-side neighbour matched; the ordering rules per
                ' operation are the same as in row 1.
                If trd2 = 1 Then
                    If operation = 1 Then 'If it's a sum
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'If it's a substraction
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() 'Authorize randomisation
                        mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 reuses chiffre4h from this attempt's lower-neighbour check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If

                ' Inactive rows are blanked and disabled as for the first form, keyed on this
                ' attempt's trd2 and trh2.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then 'Sign for multiplication
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side snap happened: the piece is tried directly
        ' above a disabled piece, matching that piece's h edge against codes 1 and 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'Color of the triangle moved
                            couleur_triangle() 'Deciphering the color
                            ' Adding 53 centres the window on ctrl.Top - 53, one piece row above
                            ' the target. A target at Top 300, Left 100 accepts a piece at Top 237
                            ' to 257 and Left 90 to 110, which then snaps to Top 247, Left 100.
                            If triangle32_1.Top - (ctrl.Top) + 53 <= 10 And triangle32_1.Top - (ctrl.Top) + 53 >= -10 And triangle32_1.Left - (ctrl.Left) <= 10 And triangle32_1.Left - (ctrl.Left) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'Color of the objective triangle
                                    chiffrage() 'Deciphering the color
                                    chiffre2h = chiffreh
                                    ' The piece is placed exactly 53 pixels above the target so
                                    ' the side checks below can compare Top with =.
                                    triangle32_1.Top = ctrl.Top - 53 'Esthetic
                                    triangle32_1.Left = ctrl.Left
                                    triangle32_1.Enabled = False
                                    trg3 = 1 'Controlling array
                                Else
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece above the target, the neighbours on the piece's own row are checked:
            ' this block reads a piece 30 pixels to the left on its d edge (codes 2 or 4) into
            ' chiffre3d, and the next block reads a piece 30 pixels to the right on its g edge
            ' (codes 3 or 4) into chiffre3g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A match on the right-hand neighbour sets the same trd3 flag as the left-hand one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_1.Left + 30 = ctrl3.Left And triangle32_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs once more after the vertical snap, with the same exclusion of
            ' triangle32_1 by name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third attempt: row 1 pairs the lower target's h number chiffre2h with
            ' the piece's own bottom number chiffre1b, and rows 2 and 3 are keyed on trd3 and
            ' trh3.
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                If operation = 1 Then 'If it's a sum
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then 'If it's a substraction
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() 'Authorize randomisation
                    mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"
                End If

                ' Row 2 reads chiffre3d and pairs it with the piece's own g number, using the same
                ' ordering rules as the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then 'If it's a sum
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'If it's a substraction
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() 'Authorize randomisation
                        mul = Int(Rnd() * 2 + 1) 'Place a random number that will be set to 1 or 2
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If

                ' Inactive rows are blanked as before, keyed on this attempt's flags.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful snap counts one placed piece and writes the new count into compteur.
        ' Rejected drops have already returned, so they never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When nothing snapped, the piece goes back to triangle32_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_1.Top = triangle32_2.Top 'Esthetic
            triangle32_1.Left = triangle32_2.Left
        End If
    End Sub
End Class
