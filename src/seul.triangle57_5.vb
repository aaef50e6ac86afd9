' Handles releasing the draggable piece triangle57_5 on the board in Panel1. It tries to attach
' the piece to a piece already placed there, checks its other edges against neighbouring pieces,
' and then opens a calculseul window with one arithmetic row for each edge that matched. Three
' placements are tried in order: to the right of an anchor piece, to its left, and above it. Each
' later placement runs only if the earlier ones found no anchor. Every edge is judged by setting
' couleur1, calling couleur_triangle and reading couleur; its number is obtained by setting
' chiffre, calling chiffrage and reading chiffred, chiffreg or chiffreh, so each shared field must
' be set right before its call. A rejected drop sends the piece back to triangle57_2's position,
' and an accepted one increases the counter shown in compteur.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class seul
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' e.button 2 is the right button and 1 the left. Apart from the right-button swap, every Exit
    ''' Sub in this handler first moves the piece back to triangle57_2's position, and a release
    ''' with no anchor does the same at the end.
    ''' </summary>
    Private Sub triangle57_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_5.MouseUpEvent
        ' A right-button release swaps the visible piece for triangle57_6. The placement checks
        ' below do not run against triangle57_5.
        If e.button = 2 Then
            triangle57_5.Visible = False
            triangle57_6.Visible = True
            ' BringToFront raises triangle57_6 in its parent's z-order, so it is drawn above any
            ' piece it overlaps.
            triangle57_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button except the right one still goes
        ' through the placement checks and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on each release so that results from an earlier drop cannot
        ' carry over. trg1, trg2 and trg3 record the anchor of each placement, trd1, trd2 and trd3
        ' a side neighbour, and trh1 and trh2 a neighbour directly below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dropped piece's own edge numbers. chiffre1g (6) faces a piece on its left,
        ' chiffre1d (3) a piece on its right, and chiffre1b (1) a piece below. Each is paired in
        ' the calculation window with the number on the touching edge of the neighbour.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 1
        ' The scan builds the 183 names triangle1_2 through triangle61_6 with even suffixes and
        ' walks Panel1.Controls for each name. Odd-suffix pieces, triangle57_5 among them, are
        ' therefore never anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, which is the same state this
                        ' handler gives triangle57_5 when it snaps. Only candidates whose Top is
                        ' more than one triangle1_1 height above socle1's Top can serve as an
                        ' anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 becomes coul12_4d. The final letter names the edge
                            ' being asked about, and the code reads couleur right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted when the piece lies within 10 pixels, either
                            ' way on both axes, of the slot just right of the candidate (Left +
                            ' 30, same Top). Example: a candidate at Left 100, Top 200 and a drop
                            ' at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left + 30) <= 10 And triangle57_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right edge must report colour 3 or 4. Any other
                                ' colour rejects the drop at once, before any neighbour is
                                ' examined.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name just placed in chiffre, and
                                    ' the right-edge result is taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' scans below use exact equality, not the 10-pixel tolerance.
                                    ' Disabling the piece marks it as placed.
                                    triangle57_5.Top = ctrl.Top
                                    triangle57_5.Left = ctrl.Left + 30
                                    triangle57_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to triangle57_2's position. Enabled is
                                    ' not touched here, unlike in the neighbour rejections below,
                                    ' which run after the snap has disabled the piece.
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second step of the right-of-anchor placement: find a placed piece directly to the right
        ' of the snapped piece, with a Left exactly 30 greater and the same Top, and check its
        ' left edge ("g"). The height filter does not apply to this scan.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' The whole control list is walked again for each candidate name, just as in
                    ' the anchor scan.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_5.Left + 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                    ' The neighbour's left edge must show colour 2 or 4. A
                                    ' mismatch undoes the snap: the piece goes back, is enabled
                                    ' again, and no calculation window opens even though trg1 is
                                    ' already set.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with the piece's right-edge
                                        ' number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third step: a placed piece whose Top is exactly 53 greater and whose Left is equal sits
        ' directly below, and its top edge ("h") is checked. Example: a piece snapped at Top 200,
        ' Left 130 needs this neighbour at Top 253, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                    ' Colours 1 through 4 all pass, so this check rejects only
                                    ' when couleur holds some other value.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by the first two placements and is
                                        ' always paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard runs whether or not an anchor was found. If a placed odd-suffix piece
        ' other than triangle57_5 occupies exactly the same Top and Left, the drop is undone. The
        ' early exit means no window opens and the counter is unchanged, while the flags keep the
        ' values set above.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' After a snap the coordinates are exact, so equality finds a piece
                            ' already sitting in that slot. Without a snap, the raw drop position
                            ' is compared. The name test stops the piece from matching itself once
                            ' it has been disabled.
                            If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                triangle57_5.Enabled = True
                                triangle57_5.Top = triangle57_2.Top
                                triangle57_5.Left = triangle57_2.Left
                                triangle57_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the window for the right-of-anchor placement. Row 1 pairs the anchor's right
        ' number with the piece's left number, row 2 the right neighbour's left number with the
        ' piece's right number, and row 3 the lower neighbour's top number with the piece's bottom
        ' number. An operation value of 1 gives +, 2 gives -, 3 gives x and 4 gives :.
        If trg1 = 1 Then
            ' Each accepted drop creates and shows a new calculseul. Timer2 is started and valide
            ' set to "1" only on this path.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater of the two numbers is written first. For example,
                ' chiffre2d 4 and chiffre1g 6 show 6 - 4. On a tie the else branch puts chiffre1g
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
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. That value decides the order of the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater number first. For example, 3 and 6 show 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was matched. It uses chiffre3g and the
            ' piece's right number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The order is drawn again for each row, so the rows of one window can come
                    ' out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row 3 is filled only when a neighbour below was matched, pairing chiffre4h with
            ' chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no neighbour shows "/" in both operands and in its answer box, and that
            ' box is disabled, so only matched edges can be answered.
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
            ' With neither a side nor a lower neighbour, only row 1 remains, so the total box is
            ' also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets the label nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". Rows 2 and 3 get labels
            ' only when their neighbour flag is set.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The left-of-anchor placement is tried only when no right-of-anchor anchor was found. It
        ' mirrors the first branch, with the slot at Left - 30 and the anchor's left edge ("g"),
        ' which must show colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 130, Top 200 and a drop at Left 92,
                                ' Top 208 give 92 - 100 = -8 and 208 - 200 = 8, both within 10, so
                                ' the piece snaps to Left 100, Top 200.
                                If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left - 30) <= 10 And triangle57_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_5.Top = ctrl.Top
                                        triangle57_5.Left = ctrl.Left - 30
                                        triangle57_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now on the left, with a Left exactly 30 smaller. Its right
            ' edge ("d") must show colour 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works here because the snap above placed the
                                    ' piece precisely 30 pixels from its anchor's grid.
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same check for a piece below as in the first branch, at Top + 53 with an
            ' equal Left, and it sets chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard, now applied at the left-of-anchor snap position, or
            ' at the raw drop position if nothing matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Only odd-suffix names are compared, and the piece's own name is
                                ' skipped.
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's left number chiffre2g with the piece's right number
            ' chiffre1d. Row 2 pairs the left neighbour's right number chiffre3d with the piece's
            ' left number chiffre1g, and row 3 matches the first branch.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 5 and chiffre1d 3 show 5 - 3.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 depends on trd2, that is, on a left neighbour whose right edge passed.
                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 depends on trh2 and uses the same chiffre4h and chiffre1b pairing as the
                ' first branch.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a neighbour get the same "/" placeholders and disabled boxes as in
                ' the first branch.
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
                ' The multiplier labels follow the same rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The above-anchor placement is tried only when neither side placement found an anchor.
        ' Here the anchor is a placed piece underneath, checked on its top edge ("h"), and colours
        ' 1 to 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must sit about one row height (53) above the anchor.
                                ' Example: an anchor at Top 300, Left 130 and a drop at Top 250,
                                ' Left 126 give 250 - 300 + 53 = 3 and 126 - 130 = -4, so the
                                ' piece snaps to Top 247, Left 130.
                                If triangle57_5.Top - ctrl.Top + 53 <= 10 And triangle57_5.Top - ctrl.Top + 53 >= -10 And triangle57_5.Left - ctrl.Left <= 10 And triangle57_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle57_5.Top = ctrl.Top - 53
                                        triangle57_5.Left = ctrl.Left
                                        triangle57_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the side neighbour at Left - 30 on its right edge for colour 3 or 4,
            ' storing chiffre3d and setting trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The raised piece keeps the anchor's Left, so its side
                                    ' neighbours are looked up at exactly 30 pixels either way on
                                    ' its new Top.
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks the side neighbour at Left + 30 on its left edge for colour 2 or 4. An
            ' accepted colour stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_5.Left + 30 = ctrl3.Left And triangle57_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard runs for the raised position, or for the raw drop position if no
            ' anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's top number chiffre2h with the piece's bottom number
            ' chiffre1b. Row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h 4 and chiffre1b 1 show 4 - 1.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 appears when trd3 was set by either side scan of this branch.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 is keyed on trh3 and otherwise follows the same pairing as the other
                ' branches.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows left without neighbours get the same "/" placeholders and disabled answer
                ' boxes.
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
                ' The multiplier labels follow trd3 and trh3 for rows 2 and 3.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A successful anchor in any branch counts one placed triangle. Drops undone by a
        ' neighbour check or the overlap guard have already left through Exit Sub, so they are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the piece returns to triangle57_2's position. Enabled needs no
        ' reset because the piece is disabled only when an anchor matches.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_5.Top = triangle57_2.Top
            triangle57_5.Left = triangle57_2.Left
        End If
    End Sub
End Class
