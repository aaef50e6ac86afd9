' Handles the mouse release on the draggable triangle piece triangle19_3: a right click swaps it
' for triangle19_4, while any other button tries to snap it against an already placed (disabled)
' triangle and then builds an arithmetic exercise from the sides that touch. Three placements are
' tried in a fixed order (to the right of a placed piece, to its left, then above it), and each
' later one runs only when the earlier ones found no anchor. Every check builds a name such as
' "coul12_4d", calls couleur_triangle and chiffrage, and reads back the shared fields couleur,
' chiffred, chiffreg and chiffreh. A successful drop disables the piece, opens a calculseul window
' filled with one to three operand pairs, and increments the placed-piece counter. Any rejection
' sends the piece back to the position of triangle19_2.
Imports System.Timers
Imports System.Runtime.InteropServices
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is 2 for the right button and 1 for the left; only 2 leaves early, so any other
    ''' value runs the same snapping logic as the left button.
    ''' </summary>
    Private Sub triangle19_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_3.MouseUpEvent

        ' A right click swaps this piece for triangle19_4 and ends the handler, so the snap logic
        ' below does not run on triangle19_3.
        If e.button = 2 Then
            triangle19_3.Visible = False
            triangle19_4.Visible = True
            ' BringToFront raises triangle19_4 to the top of its container's z-order, so it is
            ' drawn above any piece it overlaps.
            triangle19_4.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            ' Only the left button clears the drag flag; a release of any other button leaves
            ' _mouseDown as it was.
            _mouseDown = False
        End If


        ' These flags and side values are declared outside this handler, so they are reset on
        ' every release to keep an earlier drop's results from carrying over. trg1, trg2 and trg3
        ' record which of the three placements found an anchor; the trd and trh flags record
        ' whether a second neighbour was also found beside or below in that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's three sides. chiffre1g meets the right side (d) of a piece
        ' to its left, chiffre1d meets the left side (g) of a piece to its right, and chiffre1b
        ' meets the h side of a piece 53 pixels below, as the pairings further down show.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1b = 2


        ' First placement: scan every candidate anchor from triangle1_2 to triangle61_6 and try to
        ' put this piece in the slot 30 pixels to its right. Each name is looked up by walking all
        ' of Panel1's controls, so names that match no control are simply skipped.
        For a = 1 To 61


            ' b takes the values 2, 4 and 6, so only even-suffixed pieces are tried as anchors;
            ' odd-suffixed pieces are checked further down, and only for overlap.
            For b = 2 To 6 Step 2

                ' triangle, triangle2, triangle3 and triangle4 are declared outside this handler,
                ' so building a name here overwrites form-level state.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a piece that is already fixed (disabled) and whose Top lies more
                        ' than one triangle1_1 height above socle1's Top can serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' triangle = "triangle12_4", couleur1 becomes "coul12_4d", and the
                            ' final letter picks which side of the anchor is being asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the colour test below
                            ' relies on couleur_triangle having run for the current couleur1.
                            Call couleur_triangle()
                            ' This is a ±10 pixel box around the slot 30 pixels to the right of
                            ' the anchor, on the same Top. Example: an anchor at Left 100, Top 200
                            ' and a drop at Left 135, Top 205 give offsets of 5 and 5, so the
                            ' piece snaps.
                            If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And (triangle19_3.Left - (ctrl.Left + 30) <= 10 And triangle19_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's right side accepts the drop when couleur is 1 or 4.
                                ' Any other value rejects the whole placement.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same name, and its result is read from
                                    ' chiffred; that value becomes the anchor's number in the
                                    ' first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly onto the slot (Left 130, Top 200 in
                                    ' the example above) and is disabled so that it counts as
                                    ' placed. The neighbour checks below compare with =, not with
                                    ' a tolerance, so they depend on these exact coordinates.
                                    triangle19_3.Top = ctrl.Top
                                    triangle19_3.Left = ctrl.Left + 30
                                    triangle19_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle19_2's
                                    ' position and ends the handler at once, so no counter is
                                    ' incremented and the other placements are not tried.
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Second neighbour for the first placement: a fixed piece exactly 30 pixels to the right
        ' on the same row. Its left side (g) must be colour 2 or 4 to meet this piece's right
        ' side.
        If trg1 = 1 Then


            For c = 1 To 61


                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            ' Only fixed pieces count as neighbours. Unlike the anchor search, no
                            ' height limit relative to socle1 applies here.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle19_3.Left + 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg from chiffrage supplies the neighbour's number
                                        ' for row two, which is paired later with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash here undoes the snap, including re-enabling the
                                        ' piece that was disabled above, and abandons the whole
                                        ' drop.
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next


        End If

        ' Third check for the first placement: a fixed piece exactly 53 pixels lower at the same
        ' Left, whose h side must be colour 3 or 4. Its chiffreh goes to row three, paired with
        ' chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61


                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Exact equality works because the piece was just snapped to an
                                ' anchor's position. 53 is the vertical step and 30 the horizontal
                                ' step used by every check in this handler.
                                If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: if the piece now sits exactly on a fixed triangle with an odd suffix (1,
        ' 3 or 5) other than itself, the drop is undone. triangle19_3 is itself disabled by now
        ' and has an odd suffix, so the name test keeps it from matching itself.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                triangle19_3.Enabled = True
                                triangle19_3.Top = triangle19_2.Top
                                triangle19_3.Left = triangle19_2.Left
                                triangle19_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' After a successful first placement, a new calculseul window is created for the exercise.
        ' Timer2 is started and valide is set to "1" at the same moment.
        If trg1 = 1 Then

            Dim calcul = New calculseul

            ' Show opens the window without blocking, so the handler keeps filling its fields
            ' after the window is already visible.
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the arithmetic, with the sign text set at the end of each branch:
            ' 1 is addition, 2 subtraction, 3 multiplication and 4 division. Any other value
            ' leaves the operand and sign fields of this row unwritten.
            If operation = 1 Then


                ' Addition always puts the anchor's number first and this piece's side number
                ' second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g


                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts whichever value compares greater first. For chiffre2d = 3 and
                ' chiffre1g = 2 the row reads 3 - 2; on a tie the Else branch puts chiffre1g
                ' first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns values from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2: 1 keeps the anchor's number first,
                ' 2 swaps the order.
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
                ' Division uses the same greater-first ordering as subtraction, so 3 and 9 are
                ' shown as 9 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = ":"

            End If

            ' Row two is filled only when a right-hand neighbour was found. Its pair is that
            ' neighbour's chiffre3g with this piece's chiffre1d, ordered by the same rules as row
            ' one.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For chiffre3g = 4 and chiffre1d = 9 the comparison fails, so the Else branch
                    ' writes 9 first and 4 second.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then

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

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b under the same
            ' ordering rules.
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


            ' A row with no matching neighbour shows "/" in both operand boxes and gets a disabled
            ' result box holding "/", so only rows that were actually formed can be answered.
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

            ' When only row one exists, the total box is disabled too; with two or three rows it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a formed row gets nombrechiffre
            ' followed by " x", so nombrechiffre = 5 gives "5 x". m1 and m2 belong to row one and
            ' are always set; m3/m4 and m5/m6 are set only when rows two and three exist.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        ' Second placement, tried only when the first found no anchor: the piece is offered the
        ' slot 30 pixels to the left of an anchor, whose left side (g) must be colour 2 or 4 to
        ' meet this piece's right side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The same ±10 pixel box, now centred on ctrl.Left - 30. An anchor
                                ' at Left 100 accepts a drop with Left from 60 to 80, with a Top
                                ' within 10 of the anchor's.
                                If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left - 30) <= 10 And triangle19_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg becomes the anchor's number in row one and is
                                        ' later paired with this piece's chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle19_3.Top = ctrl.Top

                                        triangle19_3.Left = ctrl.Left - 30
                                        triangle19_3.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only by this placement, and it is not
                                        ' among the values cleared at the top of the handler.
                                        gauche = 1


                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Looks for a fixed piece exactly 30 pixels further left on the same row. Its right
            ' side (d) must be colour 1 or 4, and its chiffred is paired with chiffre1g in row
            ' two.
            If trg2 = 1 Then

                For c = 1 To 61


                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check matches the first placement's: 53 pixels down at the same
            ' Left, colour 3 or 4, with the number going into chiffre4h for row three.
            If trg2 = 1 Then

                For f = 1 To 61


                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()
                                    If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated for this placement's position, with the same
            ' self-exclusion by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The exercise for the second placement mirrors the first. Row one pairs the anchor's
            ' chiffre2g with chiffre1d, and row two pairs the left neighbour's chiffre3d with
            ' chiffre1g.
            If trg2 = 1 Then

                Dim calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d


                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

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

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For chiffre3d = 12 and chiffre1g = 2, the greater-first rule gives 12 -
                        ' 2.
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


                ' Rows that were not formed are blanked the same way as before, driven here by
                ' trd2 and trh2.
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

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither horizontal placement found an anchor: the piece
        ' is offered the slot 53 pixels above an anchor at the same Left, and the anchor's h side
        ' must be colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The +53 recentres the box on the slot above. For an anchor at
                                ' Top 300, a drop at Top 250 gives 250 - 300 + 53 = 3, so any Top
                                ' from 237 to 257 is accepted, with Left within 10 of the
                                ' anchor's.
                                If triangle19_3.Top - ctrl.Top + 53 <= 10 And triangle19_3.Top - ctrl.Top + 53 >= -10 And triangle19_3.Left - ctrl.Left <= 10 And triangle19_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffreh fills row one together with chiffre1b.
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 pixels above the anchor,
                                        ' which is Top 247 in that example.
                                        triangle19_3.Top = ctrl.Top - 53
                                        triangle19_3.Left = ctrl.Left
                                        triangle19_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left-hand neighbour for the third placement: a fixed piece exactly 30 pixels to the
            ' left with its right side colour 1 or 4; its number goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61


                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour for the third placement: a fixed piece exactly 30 pixels to the
            ' right whose left side must be colour 2 or 4.
            If trg3 = 1 Then

                For f = 1 To 61


                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle19_3.Left + 30 = ctrl3.Left And triangle19_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the third placement's position.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The exercise for the third placement pairs the anchor's chiffre2h with chiffre1b in
            ' row one and chiffre3d with chiffre1g in row two, using the same ordering rules as
            ' the other placements.
            If trg3 = 1 Then

                Dim calcul = New calculseul

                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b

                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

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

                If trd3 = 1 Then

                    If operation = 1 Then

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

                ' Any row whose flag is still 0 is blanked with "/" and has its result box
                ' disabled, as in the other placements.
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

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If

        End If

        ' Each successful placement adds one to the placed-piece count shown in compteur. Rejected
        ' drops have already left through Exit Sub and never reach this line.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that found no anchor in any of the three placements goes back to triangle19_2's
        ' position. Enabled is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_3.Top = triangle19_2.Top
            triangle19_3.Left = triangle19_2.Left
        End If
    End Sub

End Class
