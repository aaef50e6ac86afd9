' Handles the mouse release on the triangle piece triangle4_5. A right click swaps it for
' triangle4_6. A left release tries to lock the piece against an already placed piece and then
' builds an arithmetic exercise from the numbers on the touching edges. Three placements are tried
' in order, with the anchor to the left, to the right or below, and a later one runs only if the
' earlier ones found no anchor; each one snaps the piece, checks its other sides for neighbours,
' rejects overlaps and opens a new calculseul form with one to three operand rows. The handler
' passes values through form state: it sets couleur1 or chiffre, calls couleur_triangle or
' chiffrage, and right after reads couleur, chiffred, chiffreg or chiffreh. Any colour mismatch or
' overlap sends the piece back to triangle4_2's position and ends the handler, and only a
' successful drop adds one to compteurtriangle.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Runs each time a button is released over triangle4_5. tabl, tabl2 and tabl3 hold the
    ''' exercise form for placements 1, 2 and 3. At most one of them is created per call, because
    ''' placement 2 runs only when trg1 is 0 and placement 3 only when trg1 and trg2 are both 0.
    ''' </summary>
    Private Sub triangle4_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_5.MouseUpEvent
        Dim tabl As calculseul
        Dim tabl2 As calculseul
        Dim tabl3 As calculseul
        ' Button values follow the VB6 convention, where 1 is left and 2 is right. A right click
        ' makes triangle4_6 the visible piece, and the rest of the handler does not run for
        ' triangle4_5.
        If e.button = 2 Then
            triangle4_5.Visible = False
            triangle4_6.Visible = True
            ' BringToFront raises triangle4_6 above its sibling controls in the z-order, so pieces
            ' it overlaps do not hide it.
            triangle4_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared before any placement test, so it is false even when the drop is
        ' rejected and the handler leaves early through Exit Sub.
        If e.button = 1 Then _mouseDown = False

        ' The trg, trd and trh flags record whether, for placements 1, 2 and 3, the anchor, the
        ' side neighbour and the bottom neighbour matched. They are not local variables, so they
        ' are reset on every release; otherwise a flag set by a previous drop would still be 1
        ' here.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. chiffre1g is paired with a piece lying to its
        ' left, chiffre1d with a piece to its right and chiffre1b with the piece below. Each row
        ' of the exercise combines one of them with the number on the facing edge of the touching
        ' piece.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1b = 1
        ' Placement 1 looks for a locked anchor (Enabled False) to the left of the piece. Only the
        ' names triangleN_2, triangleN_4 and triangleN_6 for N from 1 to 61 are tried. Each name
        ' is found by scanning all of Panel1.Controls, so the search makes 183 full passes over
        ' the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a piece whose Top is above socle1.Top minus triangle1_1's height
                        ' can be an anchor. For example, with socle1.Top 500 and a height of 50,
                        ' an anchor at Top 440 is used and one at Top 460 is ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' triangle12_4 this gives "12_4", so couleur1 becomes coul12_4d, and
                            ' the final letter selects which edge of that piece is asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted when the piece lies within 10 pixels, in both
                            ' directions, of the spot 30 pixels right of the anchor. Example:
                            ' anchor at Left 100, Top 200 and piece released at Left 135, Top 195
                            ' give differences 5 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10 And triangle4_5.Left - (ctrl.Left + 30) <= 10 And triangle4_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 2 or 4 on the anchor's edge allows the join. Each colour
                                ' test in this handler accepts 4 together with one side-specific
                                ' value: 1, 2 or 3.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is given the same edge name as couleur_triangle,
                                    ' and its result is read from chiffred. chiffre2d keeps the
                                    ' anchor's number for row 1 of the exercise.
                                    chiffre2d = chiffred
                                    triangle4_5.Top = ctrl.Top
                                    triangle4_5.Left = ctrl.Left + 30
                                    ' This handler counts only disabled pieces as placed, so
                                    ' disabling triangle4_5 marks it as locked at the snapped
                                    ' position.
                                    triangle4_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The first anchor in range whose colour does not fit sends
                                    ' the piece to triangle4_2's position and stops the handler,
                                    ' even if an anchor later in the scan would fit. Enabled is
                                    ' not changed in this branch.
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Searches for the right neighbour of placement 1, which must sit exactly 30 pixels to the
        ' right on the same Top. No tolerance is used because the piece has already been snapped
        ' to exact coordinates. That neighbour's g edge must have colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle4_5.Left + 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's number for row 2, which
                                        ' is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the placement. The piece returns to
                                        ' triangle4_2's position and is enabled again so it can be
                                        ' moved. The handler exits before any form is opened or
                                        ' the counter is changed, even though trg1 is still 1.
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Searches for the bottom neighbour, which must sit exactly 53 pixels lower with the same
        ' Left. Its h edge must have colour 3 or 4, and its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a bad colour below undoes
                                        ' the snap, re-enables the piece and ends the handler.
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check rejects the drop when any locked piece named triangleN_1, triangleN_3
        ' or triangleN_5 sits at exactly the same Top and Left. The name test stops triangle4_5,
        ' which belongs to this set of names, from matching itself once it is snapped and
        ' disabled. This check runs whether or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' enplace3 is True only for an exact coordinate match, so pieces that
                            ' merely overlap by a few pixels are not caught here.
                            Dim enplace3 As Boolean = triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5"
                            If enplace3 = True Then
                                triangle4_5.Enabled = True
                                triangle4_5.Top = triangle4_2.Top
                                triangle4_5.Left = triangle4_2.Left
                                triangle4_5.Enabled = True
                                Exit Sub
                            End If
                        End If


                    End If

                Next

            Next

        Next


        ' Builds the placement 1 exercise in a new calculseul form. Show opens it without waiting,
        ' so the handler keeps running and fills the labels of the open form. Rows 2 and 3 are
        ' filled only when trd1 or trh1 is 1.
        If trg1 = 1 Then
            tabl = New calculseul
            tabl.Show()
            ' operation selects the arithmetic. With 1, the anchor's number comes first with "+".
            ' With 2 and 4, the larger number comes first with "-" or ":". With 3, the order is
            ' random with "x". Example: chiffre2d 3 and chiffre1g 6 under operation 2 give 6 - 3.
            ' Any other value leaves the row's labels as they were.
            If operation = 1 Then
                tabl.chiffre1.Text = chiffre2d
                tabl.chiffre2.Text = chiffre1g
                tabl.signe1.Text = "+"
            Else : If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        tabl.chiffre1.Text = chiffre2d
                        tabl.chiffre2.Text = chiffre1g
                    Else
                        tabl.chiffre1.Text = chiffre1g
                        tabl.chiffre2.Text = chiffre2d
                    End If
                    tabl.signe1.Text = "-"
                Else : If operation = 3 Then
                        ' Randomize reseeds the generator. Int(2 * Rnd() + 1) is 1 or 2 because
                        ' Rnd returns a value from 0 up to but not including 1. For Rnd 0.7 it
                        ' gives Int(2.4) = 2, so this piece's own number goes first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tabl.chiffre1.Text = chiffre2d
                            tabl.chiffre2.Text = chiffre1g
                        Else
                            tabl.chiffre1.Text = chiffre1g
                            tabl.chiffre2.Text = chiffre2d
                        End If
                        tabl.signe1.Text = "x"
                    Else : If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                tabl.chiffre1.Text = chiffre2d
                                tabl.chiffre2.Text = chiffre1g
                            Else
                                tabl.chiffre1.Text = chiffre1g
                                tabl.chiffre2.Text = chiffre2d
                            End If
                            tabl.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    tabl.chiffre3.Text = chiffre3g
                    tabl.chiffre4.Text = chiffre1d
                    tabl.signe2.Text = "+"
                Else : If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            tabl.chiffre3.Text = chiffre3g
                            tabl.chiffre4.Text = chiffre1d
                        Else
                            tabl.chiffre3.Text = chiffre1d
                            tabl.chiffre4.Text = chiffre3g
                        End If
                        tabl.signe2.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tabl.chiffre3.Text = chiffre3g
                                tabl.chiffre4.Text = chiffre1d
                            Else
                                tabl.chiffre3.Text = chiffre1d
                                tabl.chiffre4.Text = chiffre3g
                            End If
                            tabl.signe2.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    tabl.chiffre3.Text = chiffre3g
                                    tabl.chiffre4.Text = chiffre1d
                                Else
                                    tabl.chiffre3.Text = chiffre1d
                                    tabl.chiffre4.Text = chiffre3g
                                End If
                                tabl.signe2.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the bottom neighbour's chiffre4h with this piece's chiffre1b, again
            ' ordered by operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    tabl.chiffre5.Text = chiffre4h
                    tabl.chiffre6.Text = chiffre1b
                    tabl.signe3.Text = "+"
                Else : If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            tabl.chiffre5.Text = chiffre4h
                            tabl.chiffre6.Text = chiffre1b
                        Else
                            tabl.chiffre5.Text = chiffre1b
                            tabl.chiffre6.Text = chiffre4h
                        End If
                        tabl.signe3.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tabl.chiffre5.Text = chiffre4h
                                tabl.chiffre6.Text = chiffre1b
                            Else
                                tabl.chiffre5.Text = chiffre1b
                                tabl.chiffre6.Text = chiffre4h
                            End If
                            tabl.signe3.Text = "x"
                        Else : If operation = 4 Then

                                If chiffre4h > chiffre1b Then
                                    tabl.chiffre5.Text = chiffre4h
                                    tabl.chiffre6.Text = chiffre1b
                                Else
                                    tabl.chiffre5.Text = chiffre1b
                                    tabl.chiffre6.Text = chiffre4h
                                End If
                                tabl.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If
            ' A row with no neighbour shows "/" in both operands and in its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                tabl.chiffre3.Text = "/"
                tabl.chiffre4.Text = "/"
                tabl.resultat2.Text = "/"
                tabl.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                tabl.chiffre5.Text = "/"
                tabl.chiffre6.Text = "/"
                tabl.resultat3.Text = "/"
                tabl.resultat3.Enabled = False

            End If
            ' When only row 1 is used, the total box is also set to "/" and disabled. With at
            ' least one extra row it keeps its default state.
            If trd1 = 0 And trh1 = 0 Then
                tabl.total.Text = "/"
                tabl.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets its two labels set to nombrechiffre
            ' followed by " x". m1 and m2 go with row 1, m3 and m4 with row 2, and m5 and m6 with
            ' row 3; labels of unused rows are left unchanged.
            If chiffremultiple = 1 Then
                tabl.m1.Text = nombrechiffre & " x"
                tabl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    tabl.m3.Text = nombrechiffre & " x"
                    tabl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    tabl.m5.Text = nombrechiffre & " x"
                    tabl.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Placement 2 runs only when no left anchor was found. The anchor must lie 30 pixels to
        ' the right of the piece, within the same 10-pixel tolerance, and its g edge must have
        ' colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 130, Top 200 and piece released at Left
                                ' 92, Top 207 give differences -8 and 7, so the piece snaps to
                                ' Left 100, Top 200.
                                If triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10 And triangle4_5.Left - (ctrl.Left - 30) <= 10 And triangle4_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g keeps the anchor's number for row 1, where it
                                        ' is paired with this piece's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle4_5.Top = ctrl.Top
                                        triangle4_5.Left = ctrl.Left - 30
                                        triangle4_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in placement 1, the first anchor in range with a
                                        ' wrong colour ends the handler and leaves the piece at
                                        ' triangle4_2's position.
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The side neighbour for placement 2 must sit exactly 30 pixels to the left. Its d
            ' edge must have colour 2 or 4, and its number is kept in chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The bottom neighbour test for placement 2 works as in placement 1 and stores
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same exact-position overlap rejection is applied after the placement 2 snap. It
            ' runs only inside this branch, so only when placement 1 found nothing.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim enplace3 As Boolean = triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5"
                                If enplace3 = True Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            ' The placement 2 form pairs the anchor's chiffre2g with chiffre1d in row 1, the left
            ' neighbour's chiffre3d with chiffre1g in row 2, and chiffre4h with chiffre1b in row
            ' 3. Each row uses the same operation rules as placement 1.
            If trg2 = 1 Then
                tabl2 = New calculseul
                tabl2.Show()

                If operation = 1 Then
                    tabl2.chiffre1.Text = chiffre2g
                    tabl2.chiffre2.Text = chiffre1d
                    tabl2.signe1.Text = "+"
                Else : If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            tabl2.chiffre1.Text = chiffre2g
                            tabl2.chiffre2.Text = chiffre1d
                        Else
                            tabl2.chiffre1.Text = chiffre1d
                            tabl2.chiffre2.Text = chiffre2g
                        End If
                        tabl2.signe1.Text = "-"
                    Else : If operation = 3 Then
                            ' A new random draw is made for each row, so under operation 3 the
                            ' rows can end up in different operand orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tabl2.chiffre1.Text = chiffre2g
                                tabl2.chiffre2.Text = chiffre1d
                            Else
                                tabl2.chiffre1.Text = chiffre1d
                                tabl2.chiffre2.Text = chiffre2g
                            End If
                            tabl2.signe1.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    tabl2.chiffre1.Text = chiffre2g
                                    tabl2.chiffre2.Text = chiffre1d
                                Else
                                    tabl2.chiffre1.Text = chiffre1d
                                    tabl2.chiffre2.Text = chiffre2g
                                End If
                                tabl2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        tabl2.chiffre3.Text = chiffre3d
                        tabl2.chiffre4.Text = chiffre1g
                        tabl2.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                tabl2.chiffre3.Text = chiffre3d
                                tabl2.chiffre4.Text = chiffre1g
                            Else
                                tabl2.chiffre3.Text = chiffre1g
                                tabl2.chiffre4.Text = chiffre3d
                            End If
                            tabl2.signe2.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tabl2.chiffre3.Text = chiffre3d
                                    tabl2.chiffre4.Text = chiffre1g
                                Else
                                    tabl2.chiffre3.Text = chiffre1g
                                    tabl2.chiffre4.Text = chiffre3d
                                End If
                                tabl2.signe2.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        tabl2.chiffre3.Text = chiffre3d
                                        tabl2.chiffre4.Text = chiffre1g
                                    Else
                                        tabl2.chiffre3.Text = chiffre1g
                                        tabl2.chiffre4.Text = chiffre3d
                                    End If
                                    tabl2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        tabl2.chiffre5.Text = chiffre4h
                        tabl2.chiffre6.Text = chiffre1b
                        tabl2.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                tabl2.chiffre5.Text = chiffre4h
                                tabl2.chiffre6.Text = chiffre1b
                            Else
                                tabl2.chiffre5.Text = chiffre1b
                                tabl2.chiffre6.Text = chiffre4h
                            End If
                            tabl2.signe3.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tabl2.chiffre5.Text = chiffre4h
                                    tabl2.chiffre6.Text = chiffre1b
                                Else
                                    tabl2.chiffre5.Text = chiffre1b
                                    tabl2.chiffre6.Text = chiffre4h
                                End If
                                tabl2.signe3.Text = "x"
                            Else : If operation = 4 Then

                                    If chiffre4h > chiffre1b Then
                                        tabl2.chiffre5.Text = chiffre4h
                                        tabl2.chiffre6.Text = chiffre1b
                                    Else
                                        tabl2.chiffre5.Text = chiffre1b
                                        tabl2.chiffre6.Text = chiffre4h
                                    End If
                                    tabl2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If
                ' Unused rows of tabl2 are shown as "/" and their result boxes are disabled,
                ' mirroring placement 1.
                If trd2 = 0 Then
                    tabl2.chiffre3.Text = "/"
                    tabl2.chiffre4.Text = "/"
                    tabl2.resultat2.Text = "/"
                    tabl2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    tabl2.chiffre5.Text = "/"
                    tabl2.chiffre6.Text = "/"
                    tabl2.resultat3.Text = "/"
                    tabl2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    tabl2.total.Text = "/"
                    tabl2.total.Enabled = False
                End If
                ' The multiplier prefix labels for tabl2 follow the same rule as for tabl.
                If chiffremultiple = 1 Then
                    tabl2.m1.Text = nombrechiffre & " x"
                    tabl2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        tabl2.m3.Text = nombrechiffre & " x"
                        tabl2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        tabl2.m5.Text = nombrechiffre & " x"
                        tabl2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither side anchor was found. The anchor must lie 53 pixels
        ' below the piece, and its h edge must have colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the Top difference accepts a piece whose Top is
                                ' within 10 pixels of the anchor's Top minus 53. Example: anchor
                                ' at Top 300, Left 160 and piece at Top 250, Left 165 give 250 -
                                ' 300 + 53 = 3 and 165 - 160 = 5, so the piece snaps to Top 247,
                                ' Left 160.
                                If triangle4_5.Top - ctrl.Top + 53 <= 10 And triangle4_5.Top - ctrl.Top + 53 >= -10 And triangle4_5.Left - ctrl.Left <= 10 And triangle4_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h keeps the number on the anchor's h edge for
                                        ' row 1, where it is paired with this piece's chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle4_5.Top = ctrl.Top - 53
                                        triangle4_5.Left = ctrl.Left
                                        triangle4_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The side neighbours for placement 3 are looked for on both sides. A piece exactly 30
            ' pixels to the left is queried on its d edge (colour 2 or 4), and its number goes to
            ' chiffre3d. A piece 30 pixels to the right is handled in the next block.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A piece exactly 30 pixels to the right is queried on its g edge (colour 1 or 4), and
            ' its number goes to chiffre3g. A bad colour on either side undoes the snap and ends
            ' the handler.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_5.Left + 30 = ctrl3.Left And triangle4_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The exact-position overlap rejection is applied once more, after the placement 3
            ' snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim enplace3 As Boolean = triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5"
                                If enplace3 = True Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If


                        End If

                    Next

                Next

            Next
            ' The placement 3 form pairs the anchor's chiffre2h with chiffre1b in row 1 and
            ' chiffre3d with chiffre1g in row 2. Row 3 is filled only when trh3 is 1.
            If trg3 = 1 Then
                tabl3 = New calculseul
                tabl3.Show()

                If operation = 1 Then
                    tabl3.chiffre1.Text = chiffre2h
                    tabl3.chiffre2.Text = chiffre1b
                    tabl3.signe1.Text = "+"
                Else : If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            tabl3.chiffre1.Text = chiffre2h
                            tabl3.chiffre2.Text = chiffre1b
                        Else
                            tabl3.chiffre1.Text = chiffre1b
                            tabl3.chiffre2.Text = chiffre2h
                        End If
                        tabl3.signe1.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                tabl3.chiffre1.Text = chiffre2h
                                tabl3.chiffre2.Text = chiffre1b
                            Else
                                tabl3.chiffre1.Text = chiffre1b
                                tabl3.chiffre2.Text = chiffre2h
                            End If
                            tabl3.signe1.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    tabl3.chiffre1.Text = chiffre2h
                                    tabl3.chiffre2.Text = chiffre1b
                                Else
                                    tabl3.chiffre1.Text = chiffre1b
                                    tabl3.chiffre2.Text = chiffre2h
                                End If
                                tabl3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        tabl3.chiffre3.Text = chiffre3d
                        tabl3.chiffre4.Text = chiffre1g
                        tabl3.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                tabl3.chiffre3.Text = chiffre3d
                                tabl3.chiffre4.Text = chiffre1g
                            Else
                                tabl3.chiffre3.Text = chiffre1g
                                tabl3.chiffre4.Text = chiffre3d
                            End If
                            tabl3.signe2.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tabl3.chiffre3.Text = chiffre3d
                                    tabl3.chiffre4.Text = chiffre1g
                                Else
                                    tabl3.chiffre3.Text = chiffre1g
                                    tabl3.chiffre4.Text = chiffre3d
                                End If
                                tabl3.signe2.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        tabl3.chiffre3.Text = chiffre3d
                                        tabl3.chiffre4.Text = chiffre1g
                                    Else
                                        tabl3.chiffre3.Text = chiffre1g
                                        tabl3.chiffre4.Text = chiffre3d
                                    End If
                                    tabl3.signe2.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        tabl3.chiffre5.Text = chiffre4h
                        tabl3.chiffre6.Text = chiffre1b
                        tabl3.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                tabl3.chiffre5.Text = chiffre4h
                                tabl3.chiffre6.Text = chiffre1b
                            Else
                                tabl3.chiffre5.Text = chiffre1b
                                tabl3.chiffre6.Text = chiffre4h
                            End If
                            tabl3.signe3.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    tabl3.chiffre5.Text = chiffre4h
                                    tabl3.chiffre6.Text = chiffre1b
                                Else
                                    tabl3.chiffre5.Text = chiffre1b
                                    tabl3.chiffre6.Text = chiffre4h
                                End If
                                tabl3.signe3.Text = "x"
                            Else : If operation = 4 Then

                                    If chiffre4h > chiffre1b Then
                                        tabl3.chiffre5.Text = chiffre4h
                                        tabl3.chiffre6.Text = chiffre1b
                                    Else
                                        tabl3.chiffre5.Text = chiffre1b
                                        tabl3.chiffre6.Text = chiffre4h
                                    End If
                                    tabl3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If
                ' Unused rows of tabl3 get "/" and disabled result boxes, and the total box is
                ' disabled when neither row 2 nor row 3 is used.
                If trd3 = 0 Then
                    tabl3.chiffre3.Text = "/"
                    tabl3.chiffre4.Text = "/"
                    tabl3.resultat2.Text = "/"
                    tabl3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    tabl3.chiffre5.Text = "/"
                    tabl3.chiffre6.Text = "/"
                    tabl3.resultat3.Text = "/"
                    tabl3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    tabl3.total.Text = "/"
                    tabl3.total.Enabled = False
                End If
                ' Multiplier prefix labels for tabl3 follow the same rule as for the other two
                ' forms.
                If chiffremultiple = 1 Then
                    tabl3.m1.Text = nombrechiffre & " x"
                    tabl3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tabl3.m3.Text = nombrechiffre & " x"
                        tabl3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        tabl3.m5.Text = nombrechiffre & " x"
                        tabl3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no placement found an anchor, the piece goes back to triangle4_2's position. No
        ' branch disabled it, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_5.Top = triangle4_2.Top
            triangle4_5.Left = triangle4_2.Left
        End If

        ' Each drop that reaches this point with an anchor adds one to compteurtriangle and shows
        ' the new count in compteur. Rejected drops left through Exit Sub earlier and are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub


End Class
