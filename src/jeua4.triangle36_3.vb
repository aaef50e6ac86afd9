' Handles the release of the piece triangle36_3 on Panel1. A right click swaps it for
' triangle36_4; any other release tries three placements in turn: just right of a placed anchor
' piece, then just left of one, then on top of one. Each try snaps the piece, checks the facing
' sides of the anchor and of any touching neighbours, and may then open a calculseul window with
' one row per matched edge. Side codes come from couleur_triangle, read through couleur after
' couleur1 is set, and side numbers come from chiffrage, read through chiffred, chiffreg or
' chiffreh after chiffre is set. A mismatch or an overlap sends the piece back to triangle36_2's
' position and ends the handler; an accepted drop increments the piece counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path that rejects a drop puts the piece back at triangle36_2's Top and Left. A path
    ''' that accepts it leaves the piece snapped and disabled, and later drops treat disabled
    ''' controls as placed pieces. Any button value other than 2 runs the full search, but only
    ''' value 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle36_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_3.MouseUpEvent

        ' The right button swaps to triangle36_4 and leaves the handler, so the snap search below
        ' does not run for triangle36_3.
        If e.button = 2 Then
            ' The swap only changes visibility and z-order. triangle36_4 keeps its own Top and
            ' Left, because nothing is copied over from triangle36_3.
            triangle36_3.Visible = False
            triangle36_4.Visible = True
            triangle36_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' This ends the drag on a left release. The placement search below still runs for this
            ' button.
            _mouseDown = False
        End If
        ' The nine flags record, for each try (1 right of an anchor, 2 left of one, 3 on top of
        ' one), whether the anchor (trg), a side neighbour (trd) and a lower neighbour (trh)
        ' matched. They must be cleared on every release, because they decide which later tries
        ' run and which rows of the calculseul window get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its left, right and bottom edges. Each one is
        ' paired in a calculseul row with the number on the side that faces it. For example,
        ' chiffre1g (6) is paired with chiffre2d, the right-side number of an anchor lying to the
        ' left.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 6
        ' Try 1 looks for an anchor that the piece was dropped just to the right of. The loops
        ' rebuild each name as triangleA_B, with A from 1 to 61 and B even (2, 4, 6). Each of
        ' those 183 names is compared against every control in Panel1, so only existing controls
        ' with even suffixes can be anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces count as anchors: disabled controls whose Top is
                        ' above socle1.Top minus one triangle1_1 height. For example, with
                        ' socle1.Top at 500 and a height of 50, only controls with Top under 450
                        ' qualify. Controls lower than that line are skipped here, though the
                        ' neighbour checks further down have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives "coul12_4d". The final letter
                            ' picks which side is asked about: d for right, g for left, h for
                            ' bottom. couleur is tested right after couleur_triangle is called.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This accepts drops within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor, at the anchor's Top. For example, with the
                            ' anchor at Top 100, Left 200 and the piece released at Top 105, Left
                            ' 237, the differences are 5 and 237 - 230 = 7. Both are inside ±10,
                            ' so the piece snaps to Top 100, Left 230.
                            If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left + 30) <= 10 And triangle36_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right side faces this piece's left edge, and only
                                ' codes 2 and 4 are accepted for it. Any other code on an in-range
                                ' anchor rejects the drop at once.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is given the same name that was just used for the
                                    ' colour lookup. Its result for a d side arrives in chiffred,
                                    ' and is kept as chiffre2d for row 1 of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks below compare Top and Left with plain equality and no
                                    ' tolerance. The scan keeps going after a match, so a later
                                    ' in-range anchor would overwrite this snap and chiffre2d.
                                    triangle36_3.Top = ctrl.Top
                                    triangle36_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Later drops of other
                                    ' pieces can then use it as an anchor or a neighbour, and the
                                    ' overlap checks can detect it.
                                    triangle36_3.Enabled = False


                                    trg1 = 1
                                Else
                                    ' This is a rejection: the piece goes back to triangle36_2's
                                    ' spot, and Exit Sub skips the counter and every later check.
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour for try 1. A placed piece exactly 30 pixels further right at the
        ' same Top touches this piece's right edge, so its g side must carry code 1 or 4. Unlike
        ' the anchor search, there is no height limit here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Equality can only hold because pieces are placed on snapped
                                ' coordinates. A placed piece at Left 261 beside this piece at
                                ' Left 230 is off by one pixel, so it is ignored rather than
                                ' checked.
                                If triangle36_3.Left + 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in row 2 of the
                                        ' window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must also re-enable the
                                        ' piece, because the anchor match disabled it. Otherwise
                                        ' the piece would stay marked as placed at triangle36_2's
                                        ' spot.
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour for try 1. A placed piece exactly 53 pixels lower at the same Left
        ' touches this piece's bottom edge; its h side must carry code 3 or 4, and its number
        ' becomes chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Worked case: with the piece snapped to Top 100, Left 230, only a
                                ' placed piece at Top 153, Left 230 is checked here.
                                If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                    If (couleur = 3 Or couleur = 4) Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        triangle36_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not an anchor matched. Any placed piece with an odd
        ' suffix (1, 3 or 5) at exactly the same Top and Left rejects the drop. The name test is
        ' needed because triangle36_3 itself has an odd suffix and, once snapped, is disabled at
        ' its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                ' Enabled is restored so the piece can be dragged again from
                                ' triangle36_2's spot.
                                triangle36_3.Enabled = True
                                triangle36_3.Top = triangle36_2.Top
                                triangle36_3.Left = triangle36_2.Left
                                triangle36_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted anchor opens a new calculseul window. Row 1 always pairs the anchor's
        ' number with this piece's facing edge. Rows 2 and 3 are filled only if the side and lower
        ' neighbours matched.
        If trg1 = 1 Then
            Dim calculs As New calculseul
            calculs.Show()
            ' operation decides the sign and the operand order. With 1, the neighbour's number
            ' comes first. With 2 and 4, the larger number comes first. With 3, the order is
            ' picked at random.
            If operation = 1 Then 'addition
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction
                ' For example, with chiffre2d = 4 and chiffre1g = 6 the test fails, so the row
                ' reads 6 - 4. Equal values also take the Else branch, which puts this piece's
                ' number first.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "-"

            ElseIf operation = 3 Then 'bmultiplication
                ' Randomize reseeds from the system timer. 2 * Rnd() + 1 falls in [1, 3), so Int
                ' gives 1 or 2 with equal odds. For example, Rnd() = 0.7 gives 2.4 and mul = 2,
                ' which swaps the operands.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division uses the same larger-first ordering as subtraction, so numbers 3 and 6
                ' are shown as 6 : 3 in either order of discovery.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If
            
            ' Row 2 pairs the right-hand neighbour's left number chiffre3g with this piece's right
            ' number chiffre1d, using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then 'addition
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "-"

                ElseIf operation = 3 Then 'bmultiplication
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"
                End If
                
            End If
            
            ' Row 3 pairs the lower neighbour's top number chiffre4h with this piece's bottom
            ' number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then 'addition
                    calculs.chiffre5.Text = chiffre4h
                    calculs.chiffre6.Text = chiffre1b
                    calculs.signe3.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "-"

                ElseIf operation = 3 Then 'bmultiplication
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = ":"
                End If
                
            End If
            
            ' A row with no matching neighbour shows "/" in every box, and its resultat field is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False

            End If
            
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False

            End If
            
            ' With neither neighbour matched, total is disabled as well, so only row 1 stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If
            
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its pair of m labels; for example, nombrechiffre 3 gives "3 x". The m labels of
            ' unfilled rows are not set here.
            If chiffremultiple = 1 Then


                calculs.m1.Text = nombrechiffre & " x"
                calculs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calculs.m3.Text = nombrechiffre & " x"
                    calculs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calculs.m5.Text = nombrechiffre & " x"
                    calculs.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        
        ' Try 2 runs only if try 1 found no anchor. It repeats the scan, looking for an anchor the
        ' piece was dropped just to the left of, so the anchor's g side faces this piece's right
        ' edge (chiffre1d).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the anchor, ±10 in both
                                ' directions. For example, with the anchor at Left 200 and the
                                ' piece released at Left 175, 175 - 170 = 5 is accepted and the
                                ' piece snaps to Left 170.
                                If triangle36_3.Top - ctrl.Top <= 10 And triangle36_3.Top - ctrl.Top >= -10 And triangle36_3.Left - (ctrl.Left - 30) <= 10 And triangle36_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of the
                                        ' window opened by this try.
                                        chiffre2g = chiffreg
                                        triangle36_3.Top = ctrl.Top
                                        triangle36_3.Left = ctrl.Left - 30
                                        triangle36_3.Enabled = False


                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the mirror of try 1's side check. The neighbour now sits exactly 30 pixels
            ' to the left, and its d side (code 2 or 4) faces this piece's left edge, so its
            ' number chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in try 1. Only one try snaps per release,
            ' so sharing chiffre4h between tries causes no clash.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle36_3.Top + 53 = ctrl3.Top And triangle36_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated because try 2 may have moved the piece since the first
            ' check ran.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This window is laid out like try 1's window. The operands differ: row 1 uses
            ' chiffre2g with chiffre1d, row 2 uses chiffre3d with chiffre1g, and row 3 uses
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculss As New calculseul
                calculss.Show()
                If operation = 1 Then 'addition
                    calculss.chiffre1.Text = chiffre2g
                    calculss.chiffre2.Text = chiffre1d
                    calculss.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    ' For example, with subtraction, chiffre2g = 2 and chiffre1d = 3, the test
                    ' fails and the row reads 3 - 2.
                    If chiffre2g > chiffre1d Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = "-"

                ElseIf operation = 3 Then 'bmultiplication
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        calculss.chiffre1.Text = chiffre2g
                        calculss.chiffre2.Text = chiffre1d
                    Else
                        calculss.chiffre1.Text = chiffre1d
                        calculss.chiffre2.Text = chiffre2g
                    End If
                    calculss.signe1.Text = ":"
                End If
                
                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        calculss.chiffre3.Text = chiffre3d
                        calculss.chiffre4.Text = chiffre1g
                        calculss.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "-"

                    ElseIf operation = 3 Then 'bmultiplication
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calculss.chiffre3.Text = chiffre3d
                            calculss.chiffre4.Text = chiffre1g
                        Else
                            calculss.chiffre3.Text = chiffre1g
                            calculss.chiffre4.Text = chiffre3d
                        End If
                        calculss.signe2.Text = ":"
                    End If
                    
                End If
                
                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        calculss.chiffre5.Text = chiffre4h
                        calculss.chiffre6.Text = chiffre1b
                        calculss.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calculss.chiffre5.Text = chiffre4h
                            calculss.chiffre6.Text = chiffre1b
                        Else
                            calculss.chiffre5.Text = chiffre1b
                            calculss.chiffre6.Text = chiffre4h
                        End If
                        calculss.signe3.Text = "-"

                    ElseIf operation = 3 Then 'bmultiplication
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculss.chiffre5.Text = chiffre4h
                            calculss.chiffre6.Text = chiffre1b
                        Else
                            calculss.chiffre5.Text = chiffre1b
                            calculss.chiffre6.Text = chiffre4h
                        End If
                        calculss.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calculss.chiffre5.Text = chiffre4h
                            calculss.chiffre6.Text = chiffre1b
                        Else
                            calculss.chiffre5.Text = chiffre1b
                            calculss.chiffre6.Text = chiffre4h
                        End If
                        calculss.signe3.Text = ":"
                    End If
                    
                End If
                
                If trd2 = 0 Then
                    calculss.chiffre3.Text = "/"
                    calculss.chiffre4.Text = "/"
                    calculss.resultat2.Text = "/"
                    calculss.resultat2.Enabled = False

                End If
                
                If trh2 = 0 Then
                    calculss.chiffre5.Text = "/"
                    calculss.chiffre6.Text = "/"
                    calculss.resultat3.Text = "/"
                    calculss.resultat3.Enabled = False

                End If
                
                ' This is the same rule as in try 1: total is closed when neither the side row nor
                ' the lower row is in use.
                If trd2 = 0 And trh2 = 0 Then
                    calculss.total.Text = "/"
                    calculss.total.Enabled = False
                End If
                
                If chiffremultiple = 1 Then

                    calculss.m1.Text = nombrechiffre & " x"
                    calculss.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calculss.m3.Text = nombrechiffre & " x"
                        calculss.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calculss.m5.Text = nombrechiffre & " x"
                        calculss.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        
        ' Try 3 runs only when both side tries found no anchor. It looks for an anchor that the
        ' piece was dropped on top of.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - ctrl.Top + 53 within ±10 means the piece's Top is within
                                ' 10 pixels of 53 above the anchor's, with Left within 10 of the
                                ' anchor's. For example, an anchor at Top 300 and the piece at Top
                                ' 250 give 250 - 300 + 53 = 3, which is accepted, and the piece
                                ' snaps to Top 247.
                                If triangle36_3.Top - ctrl.Top + 53 <= 10 And triangle36_3.Top - ctrl.Top + 53 >= -10 And triangle36_3.Left - ctrl.Left <= 10 And triangle36_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's top side (h) faces this piece's bottom edge, so
                                    ' codes 3 or 4 are required, and chiffre2h is paired with
                                    ' chiffre1b in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle36_3.Top = ctrl.Top - 53
                                        triangle36_3.Left = ctrl.Left
                                        triangle36_3.Enabled = False


                                        trg3 = 1
                                    Else
                                        triangle36_3.Top = triangle36_2.Top
                                        triangle36_3.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour for try 3: a placed piece exactly 30 pixels left whose d side
            ' carries code 2 or 4; its number chiffre3d goes into row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle36_3.Left - 30 = ctrl2.Left And triangle36_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour for try 3. It stores chiffre3g and sets the same trd3 flag as
            ' the left-hand check, so either match opens row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle36_3.Left + 30 = ctrl3.Left And triangle36_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle36_3.Top = triangle36_2.Top
                                            triangle36_3.Left = triangle36_2.Left
                                            triangle36_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more, against the position chosen by try 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_3.Top = ctrl4.Top And triangle36_3.Left = ctrl4.Left And ctrl4.Name <> "triangle36_3" Then
                                    triangle36_3.Enabled = True
                                    triangle36_3.Top = triangle36_2.Top
                                    triangle36_3.Left = triangle36_2.Left
                                    triangle36_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' trh3 is never set during try 3, so row 3 of this window always shows "/" and
            ' resultat3 stays disabled.
            If trg3 = 1 Then
                Dim calculsss As New calculseul
                calculsss.Show()
                If operation = 1 Then 'addition
                    calculsss.chiffre1.Text = chiffre2h
                    calculsss.chiffre2.Text = chiffre1b
                    calculsss.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then
                        calculsss.chiffre1.Text = chiffre2h
                        calculsss.chiffre2.Text = chiffre1b
                    Else
                        calculsss.chiffre1.Text = chiffre1b
                        calculsss.chiffre2.Text = chiffre2h
                    End If
                    calculsss.signe1.Text = "-"

                ElseIf operation = 3 Then 'bmultiplication
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculsss.chiffre1.Text = chiffre2h
                        calculsss.chiffre2.Text = chiffre1b
                    Else
                        calculsss.chiffre1.Text = chiffre1b
                        calculsss.chiffre2.Text = chiffre2h
                    End If
                    calculsss.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        calculsss.chiffre1.Text = chiffre2h
                        calculsss.chiffre2.Text = chiffre1b
                    Else
                        calculsss.chiffre1.Text = chiffre1b
                        calculsss.chiffre2.Text = chiffre2h
                    End If
                    calculsss.signe1.Text = ":"
                End If
                
                ' Row 2 is filled from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then 'addition
                        calculsss.chiffre3.Text = chiffre3d
                        calculsss.chiffre4.Text = chiffre1g
                        calculsss.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calculsss.chiffre3.Text = chiffre3d
                            calculsss.chiffre4.Text = chiffre1g
                        Else
                            calculsss.chiffre3.Text = chiffre1g
                            calculsss.chiffre4.Text = chiffre3d
                        End If
                        calculsss.signe2.Text = "-"

                    ElseIf operation = 3 Then 'bmultiplication
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculsss.chiffre3.Text = chiffre3d
                            calculsss.chiffre4.Text = chiffre1g
                        Else
                            calculsss.chiffre3.Text = chiffre1g
                            calculsss.chiffre4.Text = chiffre3d
                        End If
                        calculsss.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calculsss.chiffre3.Text = chiffre3d
                            calculsss.chiffre4.Text = chiffre1g
                        Else
                            calculsss.chiffre3.Text = chiffre1g
                            calculsss.chiffre4.Text = chiffre3d
                        End If
                        calculsss.signe2.Text = ":"
                    End If
                    
                End If
                
                If trh3 = 1 Then
                    If operation = 1 Then 'addition
                        calculsss.chiffre5.Text = chiffre4h
                        calculsss.chiffre6.Text = chiffre1b
                        calculsss.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calculsss.chiffre5.Text = chiffre4h
                            calculsss.chiffre6.Text = chiffre1b
                        Else
                            calculsss.chiffre5.Text = chiffre1b
                            calculsss.chiffre6.Text = chiffre4h
                        End If
                        calculsss.signe3.Text = "-"

                    ElseIf operation = 3 Then 'bmultiplication
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculsss.chiffre5.Text = chiffre4h
                            calculsss.chiffre6.Text = chiffre1b
                        Else
                            calculsss.chiffre5.Text = chiffre1b
                            calculsss.chiffre6.Text = chiffre4h
                        End If
                        calculsss.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calculsss.chiffre5.Text = chiffre4h
                            calculsss.chiffre6.Text = chiffre1b
                        Else
                            calculsss.chiffre5.Text = chiffre1b
                            calculsss.chiffre6.Text = chiffre4h
                        End If
                        calculsss.signe3.Text = ":"
                    End If
                    
                End If
                
                If trd3 = 0 Then
                    calculsss.chiffre3.Text = "/"
                    calculsss.chiffre4.Text = "/"
                    calculsss.resultat2.Text = "/"
                    calculsss.resultat2.Enabled = False

                End If
                
                If trh3 = 0 Then
                    calculsss.chiffre5.Text = "/"
                    calculsss.chiffre6.Text = "/"
                    calculsss.resultat3.Text = "/"
                    calculsss.resultat3.Enabled = False

                End If
                
                If trd3 = 0 And trh3 = 0 Then
                    calculsss.total.Text = "/"
                    calculsss.total.Enabled = False
                End If
                
                ' This is the m-label prefixing again, limited to the rows this try filled.
                If chiffremultiple = 1 Then

                    calculsss.m1.Text = nombrechiffre & " x"
                    calculsss.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculsss.m3.Text = nombrechiffre & " x"
                        calculsss.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculsss.m5.Text = nombrechiffre & " x"
                        calculsss.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        
        ' Only accepted drops get this far, because every rejection above leaves through Exit Sub
        ' first. compteur shows the running total of accepted drops.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no try found an anchor, the piece goes back to triangle36_2's position. It is still
        ' enabled, because only an anchor match disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_3.Top = triangle36_2.Top
            triangle36_3.Left = triangle36_2.Left

        End If


    End Sub
End Class
