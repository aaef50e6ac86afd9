' Handles the mouse release over the triangle18_1 tile on Panel1. A right click swaps the tile for
' triangle18_2. Any other release tries to snap it beside an already placed, disabled tile, in one
' of three positions tried in turn: to the right of it, to the left of it, or above it. A position
' is accepted only when couleur, read after couleur_triangle runs on the touching edge, holds an
' allowed code. After a snap, further neighbours are read the same way and the slot is checked
' against placed odd-suffix tiles. A calculseul form is then opened with up to three operations
' built from values read after chiffrage, and a counter is raised.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle18_1, including the end of a drag. The tile's Top
    ''' and Left at this moment are where the drag left it, and every check below compares those
    ''' coordinates with the positions of placed tiles.
    ''' </summary>
    Private Sub triangle18_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle18_1.MouseUpEvent
        ' A right click hides this tile and shows triangle18_2 in its place on top of the others.
        ' The placement checks below do not run for triangle18_1.
        If e.button = 2 Then
            triangle18_1.Visible = False
            triangle18_2.Visible = True
            triangle18_2.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button value except 2 still falls
        ' through to the placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are reset on every call so results from an earlier release do not carry
        ' over. trg1, trg2 and trg3 record which of the three placements snapped; the trd and trh
        ' flags record whether extra neighbours were matched for the calculation rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values of this tile's edges. In every calculseul row built below,
        ' chiffre1g is paired with the tile to the left, chiffre1d with the tile to the right, and
        ' chiffre1b with the tile below.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 9

        ' First placement: the tile was dropped just right of an anchor. The loops build the 183
        ' even-suffix names from triangle1_2 to triangle61_6, and each name is looked up by
        ' walking every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The inner walk compares names one by one, so a name with no matching control
                ' simply finds nothing and the loop moves on.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles count as anchors, and only if their Top is
                        ' less than socle1.Top minus one tile height. For example, with socle1.Top
                        ' = 500 and a height of 50, an anchor needs a Top below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle5_2 gives couleur1 = "coul5_2d". The length of 12 just takes
                            ' the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call, because the test below
                            ' reads couleur right after it.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor. With the anchor at Left 100, Top 200 and a drop at Left 137,
                            ' Top 195, the differences are 7 and -5, both in range, so the tile
                            ' moves to Left 130, Top 200.
                            If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left + 30) <= 10 And triangle18_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 accept the anchor's d edge. Any other code sends
                                ' the tile back to triangle18_2's position and ends the handler,
                                ' without counting a placement or opening a form.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' chiffred is read right after it into chiffre2d, the left
                                    ' neighbour's value for row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle18_1.Top = ctrl.Top
                                    triangle18_1.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is the same
                                    ' Enabled = False test the scans here apply to other tiles.
                                    triangle18_1.Enabled = False
                                    ' The scan is not left after a match. A later anchor that is
                                    ' also within range would move the tile again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour: with the tile snapped, look for a placed tile exactly 30 pixels to its
        ' right on the same row. Unlike the anchor search, this needs exact equality and has no
        ' socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one tested, since it touches this
                                ' tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality is exact. After a snap to Left 130, Top 200, only a
                                ' tile at Left 160, Top 200 qualifies.
                                If triangle18_1.Left + 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept the g edge. The value read after
                                    ' chiffrage goes to chiffre3g for row two, and trd1 turns that
                                    ' row on.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        ' Enabled is restored because the first scan disabled the
                                        ' tile when it snapped. Without this, a rejected tile
                                        ' would stay marked as placed.
                                        triangle18_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed tile exactly 53 pixels below, in the same column, checked
        ' through its h edge. With the tile at Top 200, only a tile at Top 253 with the same Left
        ' qualifies.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 accept the h edge and fill chiffre4h for row
                                    ' three. Any other code undoes the snap exactly as the
                                    ' right-neighbour check does.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the odd-suffix tiles, which the scans above never look at. If any
        ' placed one sits at exactly this Top and Left, the slot is taken and the drop is undone.
        ' This runs before any calculseul form is created, so a rejected drop opens no form.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle18_1, which is in this odd range and
                            ' disabled after a snap, from matching its own position.
                            If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                triangle18_1.Enabled = True
                                triangle18_1.Top = triangle18_2.Top
                                triangle18_1.Left = triangle18_2.Left
                                triangle18_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each successful first placement. It is shown first
        ' and then filled, so the texts set below land on the open form.
        If trg1 = 1 Then
            Dim cl1 As New calculseul
            cl1.Show()
            ' operation picks the operator for every row: 1 is addition; 2 subtraction and 4
            ' division put the greater value by > first; 3 multiplication orders the values at
            ' random. Any other value leaves the row's texts as the form created them.
            If operation = 1 Then
                cl1.chiffre1.Text = chiffre2d
                cl1.chiffre2.Text = chiffre1g
                cl1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction with chiffre2d = 5 and chiffre1g = 3, row one reads 5 - 3. With
                ' 2 and 3 it reads 3 - 2. Equal values take the Else branch, which gives the same
                ' text.
                If chiffre2d > chiffre1g Then
                    cl1.chiffre1.Text = chiffre2d
                    cl1.chiffre2.Text = chiffre1g
                Else
                    cl1.chiffre1.Text = chiffre1g
                    cl1.chiffre2.Text = chiffre2d
                End If
                cl1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. For example, Rnd = 0.7 gives 2.4, so mul = 2 and
                ' chiffre1g goes first.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    cl1.chiffre1.Text = chiffre2d
                    cl1.chiffre2.Text = chiffre1g
                Else
                    cl1.chiffre1.Text = chiffre1g
                    cl1.chiffre2.Text = chiffre2d
                End If
                cl1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, so a value of 8
                ' against 2 always reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    cl1.chiffre1.Text = chiffre2d
                    cl1.chiffre2.Text = chiffre1g
                Else
                    cl1.chiffre1.Text = chiffre1g
                    cl1.chiffre2.Text = chiffre2d
                End If
                cl1.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's chiffre3g with this tile's chiffre1d. It uses
            ' the same operator rules as row one and is filled only when that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    cl1.chiffre3.Text = chiffre3g
                    cl1.chiffre4.Text = chiffre1d
                    cl1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cl1.chiffre3.Text = chiffre3g
                        cl1.chiffre4.Text = chiffre1d
                    Else
                        cl1.chiffre3.Text = chiffre1d
                        cl1.chiffre4.Text = chiffre3g
                    End If
                    cl1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cl1.chiffre3.Text = chiffre3g
                        cl1.chiffre4.Text = chiffre1d
                    Else
                        cl1.chiffre3.Text = chiffre1d
                        cl1.chiffre4.Text = chiffre3g
                    End If
                    cl1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cl1.chiffre3.Text = chiffre3g
                        cl1.chiffre4.Text = chiffre1d
                    Else
                        cl1.chiffre3.Text = chiffre1d
                        cl1.chiffre4.Text = chiffre3g
                    End If
                    cl1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with this tile's chiffre1b. It is
            ' filled only when trh1 is 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    cl1.chiffre5.Text = chiffre4h
                    cl1.chiffre6.Text = chiffre1b
                    cl1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cl1.chiffre5.Text = chiffre4h
                        cl1.chiffre6.Text = chiffre1b
                    Else
                        cl1.chiffre5.Text = chiffre1b
                        cl1.chiffre6.Text = chiffre4h
                    End If
                    cl1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cl1.chiffre5.Text = chiffre4h
                        cl1.chiffre6.Text = chiffre1b
                    Else
                        cl1.chiffre5.Text = chiffre1b
                        cl1.chiffre6.Text = chiffre4h
                    End If
                    cl1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cl1.chiffre5.Text = chiffre4h
                        cl1.chiffre6.Text = chiffre1b
                    Else
                        cl1.chiffre5.Text = chiffre1b
                        cl1.chiffre6.Text = chiffre4h
                    End If
                    cl1.signe3.Text = ":"
                End If
            End If



            ' A row without a neighbour shows "/" in both operands and its result box. The result
            ' box is also disabled, so nothing can be typed there.
            If trd1 = 0 Then
                cl1.chiffre3.Text = "/"
                cl1.chiffre4.Text = "/"
                cl1.resultat2.Text = "/"
                cl1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cl1.chiffre5.Text = "/"
                cl1.chiffre6.Text = "/"
                cl1.resultat3.Text = "/"
                cl1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row one is the only row filled.
            If trd1 = 0 And trh1 = 0 Then
                cl1.total.Text = "/"
                cl1.total.Enabled = False
            End If



            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" on
            ' both of its operand labels. Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                cl1.m1.Text = nombrechiffre & " x"
                cl1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cl1.m3.Text = nombrechiffre & " x"
                    cl1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cl1.m5.Text = nombrechiffre & " x"
                    cl1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second placement, tried only when the first did not snap: the tile was dropped just left
        ' of an anchor. The same height limit on the anchor applies here.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 pixels around the spot 30 pixels left of the
                                ' anchor. With the anchor at Left 100, Top 200 and a drop at Left
                                ' 63, Top 204, the differences are -7 and 4, so the tile snaps to
                                ' Left 70, Top 200. Codes 3 and 4 accept the anchor's g edge.
                                If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left - 30) <= 10 And triangle18_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_1.Top = ctrl.Top
                                        triangle18_1.Left = ctrl.Left - 30
                                        triangle18_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour is now on the left: a placed tile exactly 30 pixels to the left
            ' on the same row. It is tested through its d edge with codes 2 and 4, and fills
            ' chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After a snap to Left 70, Top 200, only a tile at Left 40,
                                    ' Top 200 matches.
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile below is tested exactly as in the first placement, 53 pixels down through
            ' its h edge, and fills chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated here so that a snap made by this placement is also
            ' undone if a placed odd-suffix tile already holds the slot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second placement. Row one pairs the right anchor's chiffre2g with
            ' chiffre1d, row two pairs the left neighbour's chiffre3d with chiffre1g, and row
            ' three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim cl2 As New calculseul
                cl2.Show()
                If operation = 1 Then
                    cl2.chiffre1.Text = chiffre2g
                    cl2.chiffre2.Text = chiffre1d
                    cl2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 4 and chiffre1d = 9, row one reads 9 - 4, because chiffre2g
                    ' is not greater.
                    If chiffre2g > chiffre1d Then
                        cl2.chiffre1.Text = chiffre2g
                        cl2.chiffre2.Text = chiffre1d
                    Else
                        cl2.chiffre1.Text = chiffre1d
                        cl2.chiffre2.Text = chiffre2g
                    End If
                    cl2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cl2.chiffre1.Text = chiffre2g
                        cl2.chiffre2.Text = chiffre1d
                    Else
                        cl2.chiffre1.Text = chiffre1d
                        cl2.chiffre2.Text = chiffre2g
                    End If
                    cl2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cl2.chiffre1.Text = chiffre2g
                        cl2.chiffre2.Text = chiffre1d
                    Else
                        cl2.chiffre1.Text = chiffre1d
                        cl2.chiffre2.Text = chiffre2g
                    End If
                    cl2.signe1.Text = ":"
                End If
                ' Row two appears only when a left neighbour was found by the exact 30-pixel
                ' check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cl2.chiffre3.Text = chiffre3d
                        cl2.chiffre4.Text = chiffre1g
                        cl2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cl2.chiffre3.Text = chiffre3d
                            cl2.chiffre4.Text = chiffre1g
                        Else
                            cl2.chiffre3.Text = chiffre1g
                            cl2.chiffre4.Text = chiffre3d
                        End If
                        cl2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cl2.chiffre3.Text = chiffre3d
                            cl2.chiffre4.Text = chiffre1g
                        Else
                            cl2.chiffre3.Text = chiffre1g
                            cl2.chiffre4.Text = chiffre3d
                        End If
                        cl2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cl2.chiffre3.Text = chiffre3d
                            cl2.chiffre4.Text = chiffre1g
                        Else
                            cl2.chiffre3.Text = chiffre1g
                            cl2.chiffre4.Text = chiffre3d
                        End If
                        cl2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        cl2.chiffre5.Text = chiffre4h
                        cl2.chiffre6.Text = chiffre1b
                        cl2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cl2.chiffre5.Text = chiffre4h
                            cl2.chiffre6.Text = chiffre1b
                        Else
                            cl2.chiffre5.Text = chiffre1b
                            cl2.chiffre6.Text = chiffre4h
                        End If
                        cl2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cl2.chiffre5.Text = chiffre4h
                            cl2.chiffre6.Text = chiffre1b
                        Else
                            cl2.chiffre5.Text = chiffre1b
                            cl2.chiffre6.Text = chiffre4h
                        End If
                        cl2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cl2.chiffre5.Text = chiffre4h
                            cl2.chiffre6.Text = chiffre1b
                        Else
                            cl2.chiffre5.Text = chiffre1b
                            cl2.chiffre6.Text = chiffre4h
                        End If
                        cl2.signe3.Text = ":"
                    End If
                End If


                ' The placeholder and disabling rules match the first form, driven here by trd2
                ' and trh2.
                If trd2 = 0 Then
                    cl2.chiffre3.Text = "/"
                    cl2.chiffre4.Text = "/"
                    cl2.resultat2.Text = "/"
                    cl2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cl2.chiffre5.Text = "/"
                    cl2.chiffre6.Text = "/"
                    cl2.resultat3.Text = "/"
                    cl2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cl2.total.Text = "/"
                    cl2.total.Enabled = False
                End If


                ' The multiple prefix follows the same per-row rule, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    cl2.m1.Text = nombrechiffre & " x"
                    cl2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        cl2.m3.Text = nombrechiffre & " x"
                        cl2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        cl2.m5.Text = nombrechiffre & " x"
                        cl2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither side placement snapped: the tile sits 53 pixels
        ' above an anchor. It is checked through the anchor's h edge, with codes 1 and 4 accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 shifts the target to the anchor's Top minus 53. With the
                                ' anchor at Left 100, Top 300 and a drop at Left 95, Top 250, the
                                ' differences are 250 - 300 + 53 = 3 and -5, so the tile snaps to
                                ' Left 100, Top 247.
                                If triangle18_1.Top - ctrl.Top + 53 <= 10 And triangle18_1.Top - ctrl.Top + 53 >= -10 And triangle18_1.Left - ctrl.Left <= 10 And triangle18_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle18_1.Top = ctrl.Top - 53
                                        triangle18_1.Left = ctrl.Left
                                        triangle18_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile above its anchor, side neighbours are looked for. First comes a placed
            ' tile exactly 30 pixels to the left, read through its d edge into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes a placed tile exactly 30 pixels to the right, read through its g edge
            ' into chiffre3g. Both side matches set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_1.Left + 30 = ctrl3.Left And triangle18_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated for this placement, undoing the snap if the slot is
            ' held by a placed odd-suffix tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third placement. Row one pairs the lower anchor's chiffre2h with
            ' chiffre1b; when trd3 is 1, row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim cl3 As New calculseul
                cl3.Show()
                If operation = 1 Then
                    cl3.chiffre1.Text = chiffre2h
                    cl3.chiffre2.Text = chiffre1b
                    cl3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h = 6 and chiffre1b = 9, subtraction gives 9 - 6 in row one.
                    If chiffre2h > chiffre1b Then
                        cl3.chiffre1.Text = chiffre2h
                        cl3.chiffre2.Text = chiffre1b
                    Else
                        cl3.chiffre1.Text = chiffre1b
                        cl3.chiffre2.Text = chiffre2h
                    End If
                    cl3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cl3.chiffre1.Text = chiffre2h
                        cl3.chiffre2.Text = chiffre1b
                    Else
                        cl3.chiffre1.Text = chiffre1b
                        cl3.chiffre2.Text = chiffre2h
                    End If
                    cl3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cl3.chiffre1.Text = chiffre2h
                        cl3.chiffre2.Text = chiffre1b
                    Else
                        cl3.chiffre1.Text = chiffre1b
                        cl3.chiffre2.Text = chiffre2h
                    End If
                    cl3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        cl3.chiffre3.Text = chiffre3d
                        cl3.chiffre4.Text = chiffre1g
                        cl3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cl3.chiffre3.Text = chiffre3d
                            cl3.chiffre4.Text = chiffre1g
                        Else
                            cl3.chiffre3.Text = chiffre1g
                            cl3.chiffre4.Text = chiffre3d
                        End If
                        cl3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cl3.chiffre3.Text = chiffre3d
                            cl3.chiffre4.Text = chiffre1g
                        Else
                            cl3.chiffre3.Text = chiffre1g
                            cl3.chiffre4.Text = chiffre3d
                        End If
                        cl3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cl3.chiffre3.Text = chiffre3d
                            cl3.chiffre4.Text = chiffre1g
                        Else
                            cl3.chiffre3.Text = chiffre1g
                            cl3.chiffre4.Text = chiffre3d
                        End If
                        cl3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        cl3.chiffre5.Text = chiffre4h
                        cl3.chiffre6.Text = chiffre1b
                        cl3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cl3.chiffre5.Text = chiffre4h
                            cl3.chiffre6.Text = chiffre1b
                        Else
                            cl3.chiffre5.Text = chiffre1b
                            cl3.chiffre6.Text = chiffre4h
                        End If
                        cl3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cl3.chiffre5.Text = chiffre4h
                            cl3.chiffre6.Text = chiffre1b
                        Else
                            cl3.chiffre5.Text = chiffre1b
                            cl3.chiffre6.Text = chiffre4h
                        End If
                        cl3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cl3.chiffre5.Text = chiffre4h
                            cl3.chiffre6.Text = chiffre1b
                        Else
                            cl3.chiffre5.Text = chiffre1b
                            cl3.chiffre6.Text = chiffre4h
                        End If
                        cl3.signe3.Text = ":"
                    End If
                End If


                ' The placeholder and disabling rules match the other two forms, driven by trd3
                ' and trh3.
                If trd3 = 0 Then
                    cl3.chiffre3.Text = "/"
                    cl3.chiffre4.Text = "/"
                    cl3.resultat2.Text = "/"
                    cl3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cl3.chiffre5.Text = "/"
                    cl3.chiffre6.Text = "/"
                    cl3.resultat3.Text = "/"
                    cl3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cl3.total.Text = "/"
                    cl3.total.Enabled = False
                End If


                ' The multiple prefix follows the same per-row rule, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    cl3.m1.Text = nombrechiffre & " x"
                    cl3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        cl3.m3.Text = nombrechiffre & " x"
                        cl3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        cl3.m5.Text = nombrechiffre & " x"
                        cl3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Each release that snapped by any of the three placements adds one to compteurtriangle
        ' and shows the new count in compteur. Rejected drops exit earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A release that matched no anchor leaves the tile where it was dropped until this line
        ' sends it back to triangle18_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_1.Top = triangle18_2.Top
            triangle18_1.Left = triangle18_2.Left
        End If
    End Sub

End Class
