' Handles the mouse release on the triangle4_1 tile in Panel1. If the tile was dropped close to a
' tile already placed and the touching edges pass the couleur test, it snaps next to that tile;
' otherwise it goes back to triangle4_2's position. Three placements are tried in a fixed order,
' and each later one runs only when no earlier one snapped: 30 pixels right of a placed tile, 30
' pixels left of one, then 53 pixels above one. After a snap the handler checks the other edges
' the tile now touches and rejects a drop onto an occupied spot. It then opens one calculseul
' window that pairs this tile's fixed edge numbers with the neighbours' numbers and raises the
' placement counter. The trg, trd and trh flags and the chiffre values are shared fields: they are
' reset or written here and read later in the same call, and couleur, chiffreg, chiffred and
' chiffreh are read right after couleur_triangle and chiffrage are called.
Imports System.Math
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle4_1. After a left release it tries three ways of
    ''' attaching the tile in order: right of a neighbour, left of one, then above one. It then
    ''' checks the other edges the tile touches, and on success opens one exercise window and counts
    ''' the placement. Any mismatch puts the tile back at triangle4_2's position.
    ''' </summary>
    Private Sub triangle4_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_1.MouseUpEvent 'rappel des triangles

        ' There is one window variable per attempt. At most one of aa, ab and ac is created in a
        ' call, because the second attempt needs trg1 at 0 and the third needs trg1 and trg2 at 0.
        Dim aa As calculseul
        Dim ab As calculseul
        Dim ac As calculseul
        ' Button 2 is the right button: triangle4_2 is shown in front instead of triangle4_1.
        ' Processing does not go on afterwards with triangle4_1's position.
        If e.button = 2 Then
            triangle4_1.Visible = False
            triangle4_2.Visible = True
            triangle4_2.BringToFront()
            ' Returning here skips the flag reset below, so the trg, trd and trh fields keep the
            ' values left by the previous release.
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 2 still runs all
        ' of the placement logic below, whether or not _mouseDown was cleared.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every branch below tests these flags for 0 or 1, so they must start at 0 on each
        ' release. The trg flags record which attempt snapped (1 right of, 2 left of, 3 above a
        ' placed tile), the trd flags a side neighbour and the trh flags the tile below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers on this tile's g, d and b edges. Each one becomes the
        ' partner operand for the number read from the touching edge of a neighbour, for example
        ' chiffre2d with chiffre1g in the first attempt.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 8


        ' First attempt: build every name triangle<a>_<b>, with a from 1 to 61 and b in 2, 4 and
        ' 6. Compare each name against all of Panel1's controls, so each name costs a full pass
        ' over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles, and this handler disables
                        ' triangle4_1 itself when it snaps. The first scan also requires the
                        ' neighbour's Top to be above socle1.Top minus triangle1_1's height; the
                        ' follow-up edge scans drop that filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle12_4 couleur1 becomes coul12_4d. couleur_triangle runs with
                            ' that name set, and couleur is tested right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is plus or minus 10 pixels around the point 30
                            ' pixels right of the placed tile at the same Top. Example: ctrl at
                            ' Top 100, Left 110 and triangle4_1 dropped at Top 105, Left 142 give
                            ' differences 5 and 2, both inside, so the tile snaps to Top 100, Left
                            ' 140.
                            If (triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10) And (triangle4_1.Left - (ctrl.Left + 30) <= 10 And triangle4_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Value 4 passes on every side; for this right-hand join only 3
                                ' also passes. A drop inside the window with any other value sends
                                ' the tile back and ends the handler, so neither the window nor
                                ' the counter is touched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre set to the same neighbour name,
                                    ' and its chiffred result becomes chiffre2d, the first operand
                                    ' of the first pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle4_1.Top = ctrl.Top
                                    triangle4_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed for the scans made on
                                    ' other tiles. The loop keeps going after the snap, so later
                                    ' iterations compare against the snapped Top and Left.
                                    triangle4_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle4_2's position is the return point for every
                                    ' rejection in this handler.
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This right-neighbour check runs only after a right-hand snap. Exact equality works
        ' because the snap already moved triangle4_1 onto the neighbour's grid. Example: a tile
        ' snapped at Left 140 looks for a placed tile at Left 170 with the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle4_1.Left + 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then

                                    ' That tile's touching edge is read with suffix g and passes
                                    ' with 2 or 4. On failure Enabled is set back to True before
                                    ' the tile returns, which undoes the disable from the snap so
                                    ' the tile can be dragged again.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the right neighbour's number for the
                                        ' second pair, which is shown next to chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next
        End If

        ' Below-neighbour check: a placed tile exactly 53 pixels lower at the same Left, read with
        ' suffix h and accepted for 1 or 4. Its number goes into chiffre4h for the third pair,
        ' next to chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: snapped at Top 100, Left 140, this matches a placed
                                ' tile at Top 153, Left 140.
                                If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next
        End If

        ' Overlap check on the odd-suffixed names triangle<h>_1, _3 and _5. If another placed tile
        ' sits at exactly triangle4_1's Top and Left, the drop is undone. It runs even when
        ' nothing snapped and before the window opens, so a collision also skips the window and
        ' the counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If _
                                triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And _
                                ctrl4.Name <> "triangle4_1" Then
                                ' Enabled goes back to True so the returned tile counts as not
                                ' placed in later scans.
                                triangle4_1.Enabled = True
                                triangle4_1.Top = triangle4_2.Top
                                triangle4_1.Left = triangle4_2.Left
                                triangle4_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window is built only after every check has passed. chiffre1 and chiffre2 always hold
        ' the snapped pair, and the sign label follows operation: 1 gives "+", 2 gives "-", 3
        ' gives "x" and 4 gives ":".
        If trg1 = 1 Then
            aa = New calculseul
            aa.Show()
            ' For addition the neighbour's number is written first.
            If operation = 1 Then
                aa.chiffre1.Text = chiffre2d
                aa.chiffre2.Text = chiffre1g
                aa.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first. With chiffre2d 4 and
                ' chiffre1g 1 the labels read 4 - 1. On a tie the Else branch puts chiffre1g
                ' first, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    aa.chiffre1.Text = chiffre2d
                    aa.chiffre2.Text = chiffre1g
                Else
                    aa.chiffre1.Text = chiffre1g
                    aa.chiffre2.Text = chiffre2d
                End If
                aa.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2*Rnd()+1) gives 1 or 2 because Rnd
                ' returns at least 0 and less than 1, so the order of the two factors is chosen at
                ' random.
                Randomize()
                mul = Int((2*Rnd()) + 1)
                If mul = 1 Then
                    aa.chiffre1.Text = chiffre2d
                    aa.chiffre2.Text = chiffre1g
                Else
                    aa.chiffre1.Text = chiffre1g
                    aa.chiffre2.Text = chiffre2d
                End If
                aa.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    aa.chiffre1.Text = chiffre2d
                    aa.chiffre2.Text = chiffre1g
                Else
                    aa.chiffre1.Text = chiffre1g
                    aa.chiffre2.Text = chiffre2d
                End If
                aa.signe1.Text = ":"

            End If
            ' The second pair is filled only when a right neighbour was found: chiffre3g against
            ' this tile's chiffre1d, with the same ordering rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    aa.chiffre3.Text = chiffre3g
                    aa.chiffre4.Text = chiffre1d
                    aa.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        aa.chiffre3.Text = chiffre3g
                        aa.chiffre4.Text = chiffre1d
                    Else
                        aa.chiffre3.Text = chiffre1d
                        aa.chiffre4.Text = chiffre3g
                    End If
                    aa.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This reseeds again so the second row gets its own random factor order.
                    Randomize()
                    mul = Int((2*Rnd()) + 1)
                    If mul = 1 Then
                        aa.chiffre3.Text = chiffre3g
                        aa.chiffre4.Text = chiffre1d
                    Else
                        aa.chiffre3.Text = chiffre1d
                        aa.chiffre4.Text = chiffre3g
                    End If
                    aa.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        aa.chiffre3.Text = chiffre3g
                        aa.chiffre4.Text = chiffre1d
                    Else
                        aa.chiffre3.Text = chiffre1d
                        aa.chiffre4.Text = chiffre3g
                    End If
                    aa.signe2.Text = ":"
                End If
            End If


            ' The third pair comes from the tile below: chiffre4h against chiffre1b, under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    aa.chiffre5.Text = chiffre4h
                    aa.chiffre6.Text = chiffre1b
                    aa.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        aa.chiffre5.Text = chiffre4h
                        aa.chiffre6.Text = chiffre1b
                    Else
                        aa.chiffre5.Text = chiffre1b
                        aa.chiffre6.Text = chiffre4h
                    End If
                    aa.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2*Rnd()) + 1)
                    If mul = 1 Then
                        aa.chiffre5.Text = chiffre4h
                        aa.chiffre6.Text = chiffre1b
                    Else
                        aa.chiffre5.Text = chiffre1b
                        aa.chiffre6.Text = chiffre4h
                    End If
                    aa.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        aa.chiffre5.Text = chiffre4h
                        aa.chiffre6.Text = chiffre1b
                    Else
                        aa.chiffre5.Text = chiffre1b
                        aa.chiffre6.Text = chiffre4h
                    End If
                    aa.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in its operand labels and its result box is disabled,
            ' so only the pairs that exist remain open for input.
            If trd1 = 0 Then
                aa.chiffre3.Text = "/"
                aa.chiffre4.Text = "/"
                aa.resultat2.Text = "/"
                aa.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                aa.chiffre5.Text = "/"
                aa.chiffre6.Text = "/"
                aa.resultat3.Text = "/"
                aa.resultat3.Enabled = False
            End If

            ' When only the snapped pair exists, the total box also shows "/" and is disabled. It
            ' stays open whenever at least one extra pair is present.
            If trd1 = 0 And trh1 = 0 Then
                aa.total.Text = "/"
                aa.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets a label showing
            ' nombrechiffre followed by " x". m3 to m6 are written only for pairs that exist.
            If chiffremultiple = 1 Then
                aa.m1.Text = nombrechiffre & " x"
                aa.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    aa.m3.Text = nombrechiffre & " x"
                    aa.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    aa.m5.Text = nombrechiffre & " x"
                    aa.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when no right-hand snap happened. The tile is tested against
        ' the point 30 pixels left of a placed tile, whose g edge must read 2 or 4. Example: ctrl
        ' at Left 200, Top 100 and a drop at Left 165, Top 96 give differences -5 and -4, so the
        ' tile snaps to Left 170, Top 100.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                If (triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10) And (triangle4_1.Left - (ctrl.Left - 30) <= 10 And triangle4_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_1.Top = ctrl.Top
                                        triangle4_1.Left = ctrl.Left - 30
                                        triangle4_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The side neighbour here is a placed tile exactly 30 pixels further left, read on its
            ' d edge with 3 or 4 accepted. Its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' This is the same below check as in the first attempt. It writes the shared chiffre4h
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' This overlap check repeats the earlier one against the left-hand snap position, with
            ' the same return and early exit.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window pairs the snapped neighbour's chiffre2g with this tile's chiffre1d, the
            ' side neighbour's chiffre3d with chiffre1g, and chiffre4h with chiffre1b. The
            ' ordering and sign rules for each operation match the first window.
            If trg2 = 1 Then

                ab = New calculseul
                ab.Show()
                If operation = 1 Then
                    ab.chiffre1.Text = chiffre2g
                    ab.chiffre2.Text = chiffre1d
                    ab.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 against chiffre1d 6 shows 9 - 6, while chiffre2g 2
                    ' shows 6 - 2.
                    If chiffre2g > chiffre1d Then
                        ab.chiffre1.Text = chiffre2g
                        ab.chiffre2.Text = chiffre1d
                    Else
                        ab.chiffre1.Text = chiffre1d
                        ab.chiffre2.Text = chiffre2g
                    End If
                    ab.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2*Rnd()) + 1)
                    If mul = 1 Then
                        ab.chiffre1.Text = chiffre2g
                        ab.chiffre2.Text = chiffre1d
                    Else
                        ab.chiffre1.Text = chiffre1d
                        ab.chiffre2.Text = chiffre2g
                    End If
                    ab.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ab.chiffre1.Text = chiffre2g
                        ab.chiffre2.Text = chiffre1d
                    Else
                        ab.chiffre1.Text = chiffre1d
                        ab.chiffre2.Text = chiffre2g
                    End If
                    ab.signe1.Text = ":"

                End If
                ' The second row appears only when the neighbour 30 pixels further left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ab.chiffre3.Text = chiffre3d
                        ab.chiffre4.Text = chiffre1g
                        ab.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ab.chiffre3.Text = chiffre3d
                            ab.chiffre4.Text = chiffre1g
                        Else
                            ab.chiffre3.Text = chiffre1g
                            ab.chiffre4.Text = chiffre3d
                        End If
                        ab.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2*Rnd()) + 1)
                        If mul = 1 Then
                            ab.chiffre3.Text = chiffre3d
                            ab.chiffre4.Text = chiffre1g
                        Else
                            ab.chiffre3.Text = chiffre1g
                            ab.chiffre4.Text = chiffre3d
                        End If
                        ab.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ab.chiffre3.Text = chiffre3d
                            ab.chiffre4.Text = chiffre1g
                        Else
                            ab.chiffre3.Text = chiffre1g
                            ab.chiffre4.Text = chiffre3d
                        End If
                        ab.signe2.Text = ":"
                    End If
                End If


                ' The third row appears only when the tile below was found.
                If trh2 = 1 Then
                    If operation = 1 Then

                        ab.chiffre5.Text = chiffre4h
                        ab.chiffre6.Text = chiffre1b
                        ab.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ab.chiffre5.Text = chiffre4h
                            ab.chiffre6.Text = chiffre1b
                        Else
                            ab.chiffre5.Text = chiffre1b
                            ab.chiffre6.Text = chiffre4h
                        End If
                        ab.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2*Rnd()) + 1)
                        If mul = 1 Then
                            ab.chiffre5.Text = chiffre4h
                            ab.chiffre6.Text = chiffre1b
                        Else
                            ab.chiffre5.Text = chiffre1b
                            ab.chiffre6.Text = chiffre4h
                        End If
                        ab.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ab.chiffre5.Text = chiffre4h
                            ab.chiffre6.Text = chiffre1b
                        Else
                            ab.chiffre5.Text = chiffre1b
                            ab.chiffre6.Text = chiffre4h
                        End If
                        ab.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are closed the same way as in the first window.
                If trd2 = 0 Then
                    ab.chiffre3.Text = "/"
                    ab.chiffre4.Text = "/"
                    ab.resultat2.Text = "/"
                    ab.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ab.chiffre5.Text = "/"
                    ab.chiffre6.Text = "/"
                    ab.resultat3.Text = "/"
                    ab.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    ab.total.Text = "/"
                    ab.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule: m3 to m6 are written only for rows
                ' that exist.
                If chiffremultiple = 1 Then
                    ab.m1.Text = nombrechiffre & " x"
                    ab.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ab.m3.Text = nombrechiffre & " x"
                        ab.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        ab.m5.Text = nombrechiffre & " x"
                        ab.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If
        ' Third attempt, run only when both side attempts failed. The tile is tested for the spot
        ' 53 pixels above a placed tile at the same Left, whose h edge must read 1 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 measures the distance to the spot above the placed
                                ' tile. Example: ctrl at Top 200, Left 80 and a drop at Top 150,
                                ' Left 85 give 150 - 200 + 53 = 3 and 5, both within 10, so the
                                ' tile snaps to Top 147, Left 80.
                                If (triangle4_1.Top - ctrl.Top + 53 <= 10 And triangle4_1.Top - ctrl.Top + 53 >= -10) And (triangle4_1.Left - ctrl.Left <= 10 And triangle4_1.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping to ctrl.Top - 53 puts the tile exactly on the
                                        ' spot that the exact-match edge scans below expect.
                                        triangle4_1.Top = ctrl.Top - 53
                                        triangle4_1.Left = ctrl.Left
                                        triangle4_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Side neighbour of the raised position: a placed tile 30 pixels to the left, read on
            ' its d edge with 3 or 4 accepted, sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' A placed tile 30 pixels to the right, read on its g edge with 2 or 4 accepted,
            ' stores its number in chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle4_1.Left + 30 = ctrl3.Left And triangle4_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' This overlap check covers the raised position and undoes the drop before any window
            ' opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window pairs chiffre2h from the tile below with this tile's chiffre1b in the
            ' first row, and chiffre3d with chiffre1g in the second. The rules for each operation
            ' match the other windows.
            If trg3 = 1 Then
                ac = New calculseul
                ac.Show()
                If operation = 1 Then
                    ac.chiffre1.Text = chiffre2h
                    ac.chiffre2.Text = chiffre1b
                    ac.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        ac.chiffre1.Text = chiffre2h
                        ac.chiffre2.Text = chiffre1b
                    Else
                        ac.chiffre1.Text = chiffre1b
                        ac.chiffre2.Text = chiffre2h
                    End If
                    ac.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2*Rnd()) + 1)
                    If mul = 1 Then
                        ac.chiffre1.Text = chiffre2h
                        ac.chiffre2.Text = chiffre1b
                    Else
                        ac.chiffre1.Text = chiffre1b
                        ac.chiffre2.Text = chiffre2h
                    End If
                    ac.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ac.chiffre1.Text = chiffre2h
                        ac.chiffre2.Text = chiffre1b
                    Else
                        ac.chiffre1.Text = chiffre1b
                        ac.chiffre2.Text = chiffre2h
                    End If
                    ac.signe1.Text = ":"

                End If
                ' trd3 alone decides whether the second row is filled.
                If trd3 = 1 Then
                    If operation = 1 Then
                        ac.chiffre3.Text = chiffre3d
                        ac.chiffre4.Text = chiffre1g
                        ac.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ac.chiffre3.Text = chiffre3d
                            ac.chiffre4.Text = chiffre1g
                        Else
                            ac.chiffre3.Text = chiffre1g
                            ac.chiffre4.Text = chiffre3d
                        End If
                        ac.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2*Rnd()) + 1)
                        If mul = 1 Then
                            ac.chiffre3.Text = chiffre3d
                            ac.chiffre4.Text = chiffre1g
                        Else
                            ac.chiffre3.Text = chiffre1g
                            ac.chiffre4.Text = chiffre3d
                        End If
                        ac.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ac.chiffre3.Text = chiffre3d
                            ac.chiffre4.Text = chiffre1g
                        Else
                            ac.chiffre3.Text = chiffre1g
                            ac.chiffre4.Text = chiffre3d
                        End If
                        ac.signe2.Text = ":"
                    End If
                End If


                ' The third row comes from chiffre4h and chiffre1b when trh3 is 1, under the same
                ' rules for each operation.
                If trh3 = 1 Then
                    If operation = 1 Then

                        ac.chiffre5.Text = chiffre4h
                        ac.chiffre6.Text = chiffre1b
                        ac.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ac.chiffre5.Text = chiffre4h
                            ac.chiffre6.Text = chiffre1b
                        Else
                            ac.chiffre5.Text = chiffre1b
                            ac.chiffre6.Text = chiffre4h
                        End If
                        ac.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2*Rnd()) + 1)
                        If mul = 1 Then
                            ac.chiffre5.Text = chiffre4h
                            ac.chiffre6.Text = chiffre1b
                        Else
                            ac.chiffre5.Text = chiffre1b
                            ac.chiffre6.Text = chiffre4h
                        End If
                        ac.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ac.chiffre5.Text = chiffre4h
                            ac.chiffre6.Text = chiffre1b
                        Else
                            ac.chiffre5.Text = chiffre1b
                            ac.chiffre6.Text = chiffre4h
                        End If
                        ac.signe3.Text = ":"
                    End If
                End If
                ' A row whose flag is 0 shows "/" and has its result box disabled, as in the other
                ' windows.
                If trd3 = 0 Then
                    ac.chiffre3.Text = "/"
                    ac.chiffre4.Text = "/"
                    ac.resultat2.Text = "/"
                    ac.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ac.chiffre5.Text = "/"
                    ac.chiffre6.Text = "/"
                    ac.resultat3.Text = "/"
                    ac.resultat3.Enabled = False
                End If

                ' The total closes only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    ac.total.Text = "/"
                    ac.total.Enabled = False
                End If

                ' The multiplier labels are set only for rows whose flags are 1.
                If chiffremultiple = 1 Then
                    ac.m1.Text = nombrechiffre & " x"
                    ac.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        ac.m3.Text = nombrechiffre & " x"
                        ac.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ac.m5.Text = nombrechiffre & " x"
                        ac.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' When no attempt snapped, the tile goes back to triangle4_2's position. This covers drops
        ' outside every snap window, which the loops above leave where they fell.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_1.Top = triangle4_2.Top
            triangle4_1.Left = triangle4_2.Left

        End If

        ' Every rejection above leaves through Exit Sub, so this point is reached with a trg flag
        ' set only after a snap has survived all checks. The count rises by one for each such
        ' release and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
