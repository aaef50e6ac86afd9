' Handles dropping the piece triangle25_6 on the panel. It tries to snap the piece beside a piece
' already placed, checks the touching edges of other placed neighbours, and opens a calculseul
' form with one arithmetic exercise per matching edge. Three ways of joining are tried in order
' (piece to the right of an anchor, to its left, then below it), and a later one runs only when no
' earlier one matched. All working state lives in Module2 fields: loop counters, the controls
' found, the match flags and the edge numbers. A piece counts as placed when its Enabled is False,
' which is what every search tests and what a successful snap sets.
Imports AxTransPicture.TransPicture
Imports System.Runtime.InteropServices
Imports System.Resources

Partial Public Class jeua3
#Region "declarations métrique écran fenetre"
#End Region
#Region "PartieMenu_ToolStrip"
#End Region

#Region "jeuas3"

#Region "déplacement triangle"

    ''' <summary>
    ''' Mouse-up handler for triangle25_6. Its results are the piece's final position, its Enabled
    ''' state, the Module2 flags and edge numbers, at most one calculseul form, and the compteur
    ''' count. The three join cases are exclusive because case 2 needs trg1 = 0 and case 3 needs
    ''' trg1 = 0 and trg2 = 0. So no drop ever opens more than one form.
    ''' </summary>
    Private Sub triangle25_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_6.MouseUpEvent
        ' Only one of these three forms is created in any call, matching the three exclusive join
        ' cases below.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' The right button hides this piece and shows triangle25_1 in its place. The handler stops
        ' here, so the placement search below does not run.
        If e.button = 2 Then
            triangle25_6.Visible = False
            triangle25_1.Visible = True
            triangle25_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag. Any other button apart from 2 still
        ' runs the placement search, with _mouseDown left unchanged.
        If e.button = 1 Then _mouseDown = False
        ' The nine match flags are cleared on every drop so that a previous drop cannot leak into
        ' the tests below. In trgN, trdN and trhN, the N is the join case (1, 2 or 3), and the
        ' three letters record the anchor, the second neighbour and the third neighbour found for
        ' that case.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' These are the fixed numbers on this piece's own edges. chiffre1g always pairs with a
        ' neighbour's "d" edge to the left, and chiffre1d with a neighbour's "g" edge to the
        ' right. chiffre1h pairs with the "b" edge of a piece 53 above.
        Module2.chiffre1g = 9
        Module2.chiffre1d = 9
        Module2.chiffre1h = 4
        ' The case 1 anchor search walks the names triangle1_1 to triangle61_5 using only the odd
        ' suffixes 1, 3 and 5, which gives 183 names. For each name it scans Panel1.Controls for
        ' the control with that name, and names that are absent match nothing. The loop variables
        ' are Module2 fields, so their last values stay visible after the handler returns.
        For Module2.a = 1 To 61
            For Module2.b = 1 To 5 Step 2
                Module2.triangle = "triangle" & CStr(Module2.a) & "_" & CStr(Module2.b)
                ' The whole control list is scanned once per name, so one search pass looks at
                ' every control 183 times.
                For Each Module2.ctrl In Panel1.Controls
                    If Module2.ctrl.Name = Module2.triangle Then
                        ' Only placed (disabled) pieces can be anchors, and only when this piece
                        ' was dropped above socle1.Top minus triangle1_1.Height. For example, with
                        ' socle1.Top at 500 and a height of 53, Top must be less than 447. Lower
                        ' drops find no anchor in any case and end back at triangle25_1's
                        ' position.
                        If Not Module2.ctrl.Enabled And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix and
                            ' keeps the rest; a length of 12 covers every name used here. So
                            ' "triangle12_3" gives the key "coul12_3d", where "d" picks the
                            ' anchor's right edge. Module2.couleur is read right after
                            ' couleur_triangle runs.
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 in each direction around the spot 30 to the
                            ' right of the anchor. For example, an anchor at Left 100, Top 200 and
                            ' a drop at Left 135, Top 195 give differences of 5 and -5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle25_6.Top - Module2.ctrl.Top <= 10 And triangle25_6.Top - Module2.ctrl.Top >= -10 And (triangle25_6.Left - (Module2.ctrl.Left + 30) <= 10 And triangle25_6.Left - (Module2.ctrl.Left + 30) >= -10) Then
                                ' Colour codes 2 and 4 accept a join on the anchor's right edge,
                                ' and code 4 is accepted by every edge test in this handler. Any
                                ' other code rejects the drop: the piece returns to triangle25_1's
                                ' position and the handler exits before any form or counter
                                ' update.
                                If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage runs on the same key, and its right-edge result
                                    ' becomes the anchor's number for exercise row 1, paired with
                                    ' chiffre1g.
                                    Module2.chiffre2d = Module2.chiffred
                                    ' Copying the anchor's exact Top and Left+30 is what lets the
                                    ' neighbour searches below compare with = instead of a
                                    ' tolerance.
                                    triangle25_6.Top = Module2.ctrl.Top
                                    triangle25_6.Left = Module2.ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The scan does not
                                    ' stop after a match, so a later anchor within range would
                                    ' overwrite the stored number and position.
                                    triangle25_6.Enabled = False
                                    Module2.trg1 = 1
                                Else
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for case 1: a placed piece exactly 30 to the right at the same Top,
        ' tested on its left edge ("g" key). For example, this piece at Left 130 matches a
        ' neighbour at Left 160.
        If Module2.trg1 = 1 Then
            For Module2.c = 1 To 61
                For Module2.d = 1 To 5 Step 2
                    Module2.triangle2 = "triangle" & CStr(Module2.c) & "_" & CStr(Module2.d)
                    For Each Module2.ctrl2 In Panel1.Controls
                        If Module2.ctrl2.Name = Module2.triangle2 Then
                            If Not Module2.ctrl2.Enabled Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_6.Left + 30 = Module2.ctrl2.Left And triangle25_6.Top = Module2.ctrl2.Top Then
                                    ' Colour 1 or 4 accepts that edge. Otherwise the drop is
                                    ' undone, and Enabled goes back to True because the anchor
                                    ' search already disabled the piece; a False value would leave
                                    ' an unplaced piece counting as placed.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for exercise row 2, paired with chiffre1d.
                                        Module2.chiffre3g = Module2.chiffreg
                                        Module2.trd1 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for case 1: a placed piece at the same Left and exactly 53 higher,
        ' tested on its bottom edge ("b" key) with colour 3 or 4. For example, this piece at Top
        ' 253 matches a neighbour at Top 200.
        If Module2.trg1 = 1 Then
            For Module2.f = 1 To 61
                For Module2.g = 1 To 5 Step 2
                    Module2.triangle3 = "triangle" & CStr(Module2.f) & "_" & CStr(Module2.g)
                    For Each Module2.ctrl3 In Panel1.Controls
                        If Module2.ctrl3.Name = Module2.triangle3 Then
                            If Not Module2.ctrl3.Enabled Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_6.Top - 53 = Module2.ctrl3.Top And triangle25_6.Left = Module2.ctrl3.Left Then
                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for exercise row 3, paired with chiffre1h. Cases 1
                                        ' and 2 both use the field chiffre4b.
                                        Module2.chiffre4b = Module2.chiffreb
                                        Module2.trh1 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-suffixed names (2, 4, 6). A placed piece already at exactly
        ' this Top and Left means the spot is taken, so the drop is undone. This piece's own name
        ' has suffix 6 and it is disabled after a snap, so without the name test it would always
        ' find itself. The check runs even when no anchor was found.
        For Module2.h = 1 To 61
            For Module2.i = 2 To 6 Step 2
                Module2.triangle4 = "triangle" & CStr(Module2.h) & "_" & CStr(Module2.i)
                For Each Module2.ctrl4 In Panel1.Controls
                    If Module2.ctrl4.Name = Module2.triangle4 Then
                        If Not Module2.ctrl4.Enabled Then
                            If triangle25_6.Top = Module2.ctrl4.Top And triangle25_6.Left = Module2.ctrl4.Left And Not Module2.ctrl4.Name = "triangle25_6" Then
                                triangle25_6.Enabled = True
                                triangle25_6.Top = triangle25_1.Top
                                triangle25_6.Left = triangle25_1.Left
                                triangle25_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the case 1 form. Rows 1 to 3 hold the anchor join, the right-hand join and the
        ' upper join, each as a two-number exercise. The sign comes from Module2.operation: 1
        ' gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any other value leaves row 1
        ' unwritten. The form is shown first and its fields are filled while it is open.
        If Module2.trg1 = 1 Then
            calcul1 = New calculseul()
            calcul1.Show()
            ' For addition the anchor's number is always written first.
            If Module2.operation = 1 Then
                calcul1.chiffre1.Text = CStr(Module2.chiffre2d)
                calcul1.chiffre2.Text = CStr(Module2.chiffre1g)
                calcul1.signe1.Text = "+"
            ElseIf Module2.operation = 2 Then
                ' For subtraction the larger number goes first, so chiffre2d 3 against chiffre1g 9
                ' gives "9 - 3". Equal numbers take the Else branch, where the order makes no
                ' difference.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calcul1.chiffre1.Text = CStr(Module2.chiffre2d)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(Module2.chiffre1g)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre2d)
                End If
                calcul1.signe1.Text = "-"
            ElseIf Module2.operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2, so the order of the two factors is picked at
                ' random. Randomize reseeds the generator before each pick, and Module2.mul keeps
                ' the last choice made.
                Randomize()
                Module2.mul = CInt(Int(2 * Rnd() + 1))
                If Module2.mul = 1 Then
                    calcul1.chiffre1.Text = CStr(Module2.chiffre2d)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(Module2.chiffre1g)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre2d)
                End If
                calcul1.signe1.Text = "x"
            ElseIf Module2.operation = 4 Then
                ' Division also puts the larger number first, as subtraction does, so 3 and 9 show
                ' as "9 : 3".
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calcul1.chiffre1.Text = CStr(Module2.chiffre2d)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(Module2.chiffre1g)
                    calcul1.chiffre2.Text = CStr(Module2.chiffre2d)
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d under the same ordering rules as row 1.
            If Module2.trd1 = 1 Then
                If Module2.operation = 1 Then
                    calcul1.chiffre3.Text = CStr(Module2.chiffre3g)
                    calcul1.chiffre4.Text = CStr(Module2.chiffre1d)
                    calcul1.signe2.Text = "+"
                ElseIf Module2.operation = 2 Then
                    ' For example, chiffre3g 4 against chiffre1d 9 is written as "9 - 4".
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calcul1.chiffre3.Text = CStr(Module2.chiffre3g)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(Module2.chiffre1d)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre3g)
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = CInt(Int(2 * Rnd() + 1))
                    If Module2.mul = 1 Then
                        calcul1.chiffre3.Text = CStr(Module2.chiffre3g)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(Module2.chiffre1d)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre3g)
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calcul1.chiffre3.Text = CStr(Module2.chiffre3g)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(Module2.chiffre1d)
                        calcul1.chiffre4.Text = CStr(Module2.chiffre3g)
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the upper neighbour matched. It pairs chiffre4b with
            ' chiffre1h.
            If Module2.trh1 = 1 Then
                If Module2.operation = 1 Then
                    calcul1.chiffre5.Text = CStr(Module2.chiffre4b)
                    calcul1.chiffre6.Text = CStr(Module2.chiffre1h)
                    calcul1.signe3.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre4b > Module2.chiffre1h Then
                        calcul1.chiffre5.Text = CStr(Module2.chiffre4b)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(Module2.chiffre1h)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre4b)
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = CInt(Int(2 * Rnd() + 1))
                    If Module2.mul = 1 Then
                        calcul1.chiffre5.Text = CStr(Module2.chiffre4b)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(Module2.chiffre1h)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre4b)
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4b > Module2.chiffre1h Then
                        calcul1.chiffre5.Text = CStr(Module2.chiffre4b)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(Module2.chiffre1h)
                        calcul1.chiffre6.Text = CStr(Module2.chiffre4b)
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour show "/" in every field, and their answer box is
            ' disabled.
            If Module2.trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If Module2.trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is also set to "/" and disabled. One
            ' extra row is enough to keep it active.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used number slot gets the label nombrechiffre
            ' followed by " x". Slots m1 and m2 always belong to row 1, while m3 to m6 are
            ' labelled only for rows that were filled.
            If Module2.chiffremultiple = 1 Then
                calcul1.m1.Text = CStr(Module2.nombrechiffre) & " x"
                calcul1.m2.Text = CStr(Module2.nombrechiffre) & " x"
                If Module2.trd1 = 1 Then
                    calcul1.m3.Text = CStr(Module2.nombrechiffre) & " x"
                    calcul1.m4.Text = CStr(Module2.nombrechiffre) & " x"
                End If
                If Module2.trh1 = 1 Then
                    calcul1.m5.Text = CStr(Module2.nombrechiffre) & " x"
                    calcul1.m6.Text = CStr(Module2.nombrechiffre) & " x"
                End If
            End If
        End If
        ' Case 2 runs only when case 1 found no anchor. Here the piece may sit 30 to the left of a
        ' placed piece, joined on that piece's left edge ("g" key, colour 1 or 4). It uses the
        ' same tolerance of 10 and the same height limit as case 1.
        If Module2.trg1 = 0 Then
            For Module2.a = 1 To 61
                For Module2.b = 1 To 5 Step 2
                    Module2.triangle = "triangle" & CStr(Module2.a) & "_" & CStr(Module2.b)
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            If Not Module2.ctrl.Enabled And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 100, Top 200 and a drop at Left
                                ' 65, Top 205 give differences of -5 and 5, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle25_6.Top - Module2.ctrl.Top <= 10 And triangle25_6.Top - Module2.ctrl.Top >= -10 And triangle25_6.Left - (Module2.ctrl.Left - 30) <= 10 And triangle25_6.Left - (Module2.ctrl.Left - 30) >= -10 Then
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        chiffrage()
                                        Module2.chiffre2g = Module2.chiffreg
                                        triangle25_6.Top = Module2.ctrl.Top
                                        triangle25_6.Left = Module2.ctrl.Left - 30
                                        triangle25_6.Enabled = False
                                        Module2.trg2 = 1
                                        ' Module2.gauche is written only in this case, and unlike
                                        ' the match flags it is not reset at the top of the
                                        ' handler.
                                        Module2.gauche = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for case 2: a placed piece exactly 30 to the left at the same Top,
            ' tested on its right edge ("d" key, colour 2 or 4). Its number becomes chiffre3d for
            ' row 2.
            If Module2.trg2 = 1 Then
                For Module2.c = 1 To 61
                    For Module2.d = 1 To 5 Step 2
                        Module2.triangle2 = "triangle" & CStr(Module2.c) & "_" & CStr(Module2.d)
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Not Module2.ctrl2.Enabled Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, this piece at Left 70 matches a neighbour at
                                    ' Left 40.
                                    If triangle25_6.Left - 30 = Module2.ctrl2.Left And triangle25_6.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour for case 2 follows the same rule as in case 1: a placed piece
            ' exactly 53 above at the same Left, tested on its bottom edge with colour 3 or 4.
            If Module2.trg2 = 1 Then
                For Module2.f = 1 To 61
                    For Module2.g = 1 To 5 Step 2
                        Module2.triangle3 = "triangle" & CStr(Module2.f) & "_" & CStr(Module2.g)
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Not Module2.ctrl3.Enabled Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_6.Top - 53 = Module2.ctrl3.Top And triangle25_6.Left = Module2.ctrl3.Left Then
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "b"
                                            chiffrage()
                                            Module2.chiffre4b = Module2.chiffreb
                                            Module2.trh2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as in case 1, reached only when case 1 had no anchor.
            For Module2.h = 1 To 61
                For Module2.i = 2 To 6 Step 2
                    Module2.triangle4 = "triangle" & CStr(Module2.h) & "_" & CStr(Module2.i)
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Not Module2.ctrl4.Enabled Then
                                If triangle25_6.Top = Module2.ctrl4.Top And triangle25_6.Left = Module2.ctrl4.Left And Not Module2.ctrl4.Name = "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the case 2 form. Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign
            ' and ordering rules are the same as in case 1.
            If Module2.trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()
                If Module2.operation = 1 Then
                    calcul2.chiffre1.Text = CStr(Module2.chiffre2g)
                    calcul2.chiffre2.Text = CStr(Module2.chiffre1d)
                    calcul2.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    ' The larger number goes first, so chiffre2g 12 against chiffre1d 9 gives "12
                    ' - 9".
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calcul2.chiffre1.Text = CStr(Module2.chiffre2g)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(Module2.chiffre1d)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre2g)
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = CInt(Int(2 * Rnd() + 1))
                    If Module2.mul = 1 Then
                        calcul2.chiffre1.Text = CStr(Module2.chiffre2g)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(Module2.chiffre1d)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre2g)
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calcul2.chiffre1.Text = CStr(Module2.chiffre2g)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(Module2.chiffre1d)
                        calcul2.chiffre2.Text = CStr(Module2.chiffre2g)
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If Module2.trd2 = 1 Then
                    If Module2.operation = 1 Then
                        calcul2.chiffre3.Text = CStr(Module2.chiffre3d)
                        calcul2.chiffre4.Text = CStr(Module2.chiffre1g)
                        calcul2.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calcul2.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = CInt(Int(2 * Rnd() + 1))
                        If Module2.mul = 1 Then
                            calcul2.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calcul2.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul2.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the upper neighbour matched.
                If Module2.trh2 = 1 Then
                    If Module2.operation = 1 Then
                        calcul2.chiffre5.Text = CStr(Module2.chiffre4b)
                        calcul2.chiffre6.Text = CStr(Module2.chiffre1h)
                        calcul2.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4b > Module2.chiffre1h Then
                            calcul2.chiffre5.Text = CStr(Module2.chiffre4b)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(Module2.chiffre1h)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre4b)
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = CInt(Int(2 * Rnd() + 1))
                        If Module2.mul = 1 Then
                            calcul2.chiffre5.Text = CStr(Module2.chiffre4b)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(Module2.chiffre1h)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre4b)
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4b > Module2.chiffre1h Then
                            calcul2.chiffre5.Text = CStr(Module2.chiffre4b)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre1h)
                        Else
                            calcul2.chiffre5.Text = CStr(Module2.chiffre1h)
                            calcul2.chiffre6.Text = CStr(Module2.chiffre4b)
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The "/" blanking and the slot labels follow the same rules as in case 1, keyed
                ' on trd2 and trh2.
                If Module2.trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If Module2.trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If Module2.chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(Module2.nombrechiffre) & " x"
                    calcul2.m2.Text = CStr(Module2.nombrechiffre) & " x"
                    If Module2.trd2 = 1 Then
                        calcul2.m3.Text = CStr(Module2.nombrechiffre) & " x"
                        calcul2.m4.Text = CStr(Module2.nombrechiffre) & " x"
                    End If
                    If Module2.trh2 = 1 Then
                        calcul2.m5.Text = CStr(Module2.nombrechiffre) & " x"
                        calcul2.m6.Text = CStr(Module2.nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' Case 3 runs only when neither sideways anchor was found. Here the piece may sit 53 below
        ' a placed piece at the same Left, joined on that piece's bottom edge ("b" key, colour 3
        ' or 4).
        If Module2.trg1 = 0 And Module2.trg2 = 0 Then
            For Module2.a = 1 To 61
                For Module2.b = 1 To 5 Step 2
                    Module2.triangle = "triangle" & CStr(Module2.a) & "_" & CStr(Module2.b)
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            If Not Module2.ctrl.Enabled And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical test subtracts 53 before applying the window of 10.
                                ' For example, an anchor at Top 200, Left 100 and a drop at Top
                                ' 258, Left 96 give 258 - 200 - 53 = 5 and -4. The piece therefore
                                ' snaps to Top 253, Left 100.
                                If triangle25_6.Top - Module2.ctrl.Top - 53 <= 10 And triangle25_6.Top - Module2.ctrl.Top - 53 >= -10 And (triangle25_6.Left - Module2.ctrl.Left <= 10 And triangle25_6.Left - Module2.ctrl.Left >= -10) Then
                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept as chiffre2b for row 1, paired with chiffre1h,
                                        ' because the anchor is the piece directly above.
                                        Module2.chiffre2b = Module2.chiffreb
                                        triangle25_6.Top = Module2.ctrl.Top + 53
                                        triangle25_6.Left = Module2.ctrl.Left
                                        triangle25_6.Enabled = False
                                        Module2.trg3 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for case 3: a placed piece exactly 30 to the left at the same Top,
            ' tested on its right edge ("d", colour 2 or 4). Its number goes into chiffre3d, the
            ' same field case 2 uses.
            If Module2.trg3 = 1 Then
                For Module2.c = 1 To 61
                    For Module2.d = 1 To 5 Step 2
                        Module2.triangle2 = "triangle" & CStr(Module2.c) & "_" & CStr(Module2.d)
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Not Module2.ctrl2.Enabled Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_6.Left - 30 = Module2.ctrl2.Left And triangle25_6.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour for case 3 is also sideways: a placed piece exactly 30 to the
            ' right, tested on its left edge ("g", colour 1 or 4). The spot 53 above is the
            ' anchor's own position, so it is not searched again.
            If Module2.trg3 = 1 Then
                For Module2.f = 1 To 61
                    For Module2.g = 1 To 5 Step 2
                        Module2.triangle3 = "triangle" & CStr(Module2.f) & "_" & CStr(Module2.g)
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Not Module2.ctrl3.Enabled Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_6.Left + 30 = Module2.ctrl3.Left And triangle25_6.Top = Module2.ctrl3.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                            chiffrage()
                                            Module2.chiffre4g = Module2.chiffreg
                                            Module2.trh3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check once more, reached only in case 3.
            For Module2.h = 1 To 61
                For Module2.i = 2 To 6 Step 2
                    Module2.triangle4 = "triangle" & CStr(Module2.h) & "_" & CStr(Module2.i)
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Not Module2.ctrl4.Enabled Then
                                If triangle25_6.Top = Module2.ctrl4.Top And triangle25_6.Left = Module2.ctrl4.Left And Not Module2.ctrl4.Name = "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the case 3 form. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If Module2.trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                If Module2.operation = 1 Then
                    calcul3.chiffre1.Text = CStr(Module2.chiffre2b)
                    calcul3.chiffre2.Text = CStr(Module2.chiffre1h)
                    calcul3.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre2b > Module2.chiffre1h Then
                        calcul3.chiffre1.Text = CStr(Module2.chiffre2b)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul3.chiffre1.Text = CStr(Module2.chiffre1h)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre2b)
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = CInt(Int(2 * Rnd() + 1))
                    If Module2.mul = 1 Then
                        calcul3.chiffre1.Text = CStr(Module2.chiffre2b)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul3.chiffre1.Text = CStr(Module2.chiffre1h)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre2b)
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2b > Module2.chiffre1h Then
                        calcul3.chiffre1.Text = CStr(Module2.chiffre2b)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre1h)
                    Else
                        calcul3.chiffre1.Text = CStr(Module2.chiffre1h)
                        calcul3.chiffre2.Text = CStr(Module2.chiffre2b)
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If Module2.trd3 = 1 Then
                    If Module2.operation = 1 Then
                        calcul3.chiffre3.Text = CStr(Module2.chiffre3d)
                        calcul3.chiffre4.Text = CStr(Module2.chiffre1g)
                        calcul3.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calcul3.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = CInt(Int(2 * Rnd() + 1))
                        If Module2.mul = 1 Then
                            calcul3.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calcul3.chiffre3.Text = CStr(Module2.chiffre3d)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(Module2.chiffre1g)
                            calcul3.chiffre4.Text = CStr(Module2.chiffre3d)
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right-hand neighbour matched.
                If Module2.trh3 = 1 Then
                    If Module2.operation = 1 Then
                        calcul3.chiffre5.Text = CStr(Module2.chiffre4g)
                        calcul3.chiffre6.Text = CStr(Module2.chiffre1d)
                        calcul3.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4g > Module2.chiffre1d Then
                            calcul3.chiffre5.Text = CStr(Module2.chiffre4g)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre1d)
                        Else
                            calcul3.chiffre5.Text = CStr(Module2.chiffre1d)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre4g)
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = CInt(Int(2 * Rnd() + 1))
                        If Module2.mul = 1 Then
                            calcul3.chiffre5.Text = CStr(Module2.chiffre4g)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre1d)
                        Else
                            calcul3.chiffre5.Text = CStr(Module2.chiffre1d)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre4g)
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4g > Module2.chiffre1d Then
                            calcul3.chiffre5.Text = CStr(Module2.chiffre4g)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre1d)
                        Else
                            calcul3.chiffre5.Text = CStr(Module2.chiffre1d)
                            calcul3.chiffre6.Text = CStr(Module2.chiffre4g)
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The same "/" blanking as in the other cases, keyed on trd3 and trh3.
                If Module2.trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If Module2.trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The same slot labels, shown only for rows that were filled.
                If Module2.chiffremultiple = 1 Then
                    calcul3.m1.Text = CStr(Module2.nombrechiffre) & " x"
                    calcul3.m2.Text = CStr(Module2.nombrechiffre) & " x"
                    If Module2.trd3 = 1 Then
                        calcul3.m3.Text = CStr(Module2.nombrechiffre) & " x"
                        calcul3.m4.Text = CStr(Module2.nombrechiffre) & " x"
                    End If
                    If Module2.trh3 = 1 Then
                        calcul3.m5.Text = CStr(Module2.nombrechiffre) & " x"
                        calcul3.m6.Text = CStr(Module2.nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' When no case found an anchor, the piece goes back to triangle25_1's position. This
        ' covers drops below the height limit and drops near no placed piece.
        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then
            triangle25_6.Top = triangle25_1.Top
            triangle25_6.Left = triangle25_1.Left
        End If
        ' The counter rises by one per successful drop, however many neighbours matched. Drops
        ' that exited early above never reach this point.
        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = CStr(Module2.compteurtriangle)
        End If
    End Sub

#End Region
#End Region
End Class
