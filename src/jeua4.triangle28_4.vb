' Handles the release of the triangle28_4 tile and tries to fit it against tiles already placed in
' Panel1. A right-click swaps the tile for triangle28_5. Any other release tries three placements
' in a fixed order: just right of a placed odd-suffixed tile, then just left of one, then just
' below one. Each touching edge is accepted only if the colour code that couleur_triangle leaves
' in couleur allows it. Edge numbers come from chiffrage, and a tile overlapping a placed
' even-suffixed tile is rejected. An accepted placement opens a calculseul form with up to three
' number pairs, whose operation depends on operation, and increases compteurtriangle.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads and writes many form-level fields shared with couleur_triangle and chiffrage: couleur1
    ''' and chiffre are set before each call, and couleur, chiffred, chiffreg and chiffreb are read
    ''' after it. Any early return leaves triangle28_4 at triangle28_1's position, with no
    ''' calculseul form and no counter change.
    ''' </summary>
    Private Sub triangle28_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_4.MouseUpEvent
        ' Only one of these is created per release, because the three placement cases are
        ' exclusive: case 2 runs only when trg1 is 0, and case 3 only when trg1 and trg2 are both
        ' 0.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' Button 2 hides this tile and shows triangle28_5 in front in its place. The handler leaves
        ' here, so the rest of the handler does not run for triangle28_4.
        If e.button = 2 Then
            triangle28_4.Visible = False
            triangle28_5.Visible = True
            triangle28_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Clears all nine flags so that nothing carries over from an earlier release. trg1, trg2
        ' and trg3 record which case snapped the tile. The matching trd and trh flags record
        ' whether a second and a third neighbour edge were also found for that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this tile's own edges: g is 1, d is 7 and h is 8. Each is paired on the
        ' calculseul form with the number of the neighbour edge it touches. For example, chiffre1g
        ' goes with a right-hand d edge, and chiffre1h goes with a b edge.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 8
        ' Case 1 walks every name from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5.
        ' For each name it searches Panel1.Controls, so names with no control are simply never
        ' matched. This is 183 names times the number of controls in the panel for every scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. The tile being dropped must also
                        ' have its top above socle1.Top minus triangle1_1.Height, otherwise case 1
                        ' ignores every neighbour.
                        If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For example, triangle12_3 gives "12_3", so couleur1
                            ' becomes "coul12_3d", which names the d edge of that tile.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"   '/position de la couleur sur le triangle 
                            couleur_triangle()
                            '/centrage de la forme grace au calcul de l'allonge et de l'espace pour trouver la position luy
                            If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left + 30) <= 10 And triangle28_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d edge accepts colour codes 3 or 4. Any other
                                ' code means the edges clash, so the tile is sent back.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    ' After chiffrage runs, the number is read from chiffred and
                                    ' kept in chiffre2d. It is paired later with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moves the tile to the exact offset and disables it. The
                                    ' later neighbour and overlap scans compare positions with
                                    ' "=", so they depend on this exact snap and not on the drop
                                    ' position.
                                    triangle28_4.Top = ctrl.Top
                                    triangle28_4.Left = ctrl.Left + 30
                                    triangle28_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile is still enabled here, so only its position is
                                    ' restored before the handler returns.
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' The right-hand neighbour is checked only after a case 1 snap. It must be a placed
        ' odd-suffixed tile whose Left is exactly 30 more and whose Top is the same.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle28_4.Left + 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                    ' The neighbour's g edge accepts colour codes 2 or 4. A match
                                    ' stores its number in chiffre3g for pairing with chiffre1d
                                    ' and sets trd1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled by the snap above, so a rejection
                                        ' here must also re-enable it. Otherwise it would stay in
                                        ' a placed state at the start position.
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Checks for a placed odd-suffixed tile exactly 53 above, at the same Left, whose b edge
        ' must carry colour 1 or 4. Its number goes to chiffre4b, which is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check using even suffixes 2, 4 and 6. If any placed even tile sits at exactly
        ' the tile's snapped position, the placement is undone even though the edges matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The tile is itself disabled after a snap and would always match its
                            ' own position. The name test keeps it from rejecting itself.
                            If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                triangle28_4.Enabled = True
                                triangle28_4.Top = triangle28_1.Top
                                triangle28_4.Left = triangle28_1.Left
                                triangle28_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'envoi des calculs
        '/cas des triangles inférieurs 3
        If trg1 = 1 Then
            ' Builds the calculation form for case 1. Row 1 always holds the snap pair. Rows 2 and
            ' 3 are filled only when trd1 or trh1 is set.
            calculseul1 = New calculseul
            calculseul1.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". If operation
            ' has any other value, no operands or sign are written for that row.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. For example, chiffre2d 5 and chiffre1g
                ' 1 give 5 - 1. On a tie the Else branch puts chiffre1g first, which shows the
                ' same value either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. This picks one of the two operand orders with equal
                ' chance. Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g number with this tile's d number. It
            ' follows the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this tile's h number, again
            ' following the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" and have their result box disabled, so only real
            ' pairs can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When neither extra row exists, there is nothing to add up, so the total box is also
            ' filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand shown gets the label nombrechiffre followed
            ' by " x". Rows 2 and 3 are labelled only if they were filled.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        '/cas du triangle gauche

        If trg1 = 0 Then
            ' Case 2 runs only when case 1 did not snap. It repeats the odd-suffixed scan but
            ' tries to place the tile just left of a placed tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same placed-tile and socle1 height conditions as case
                            ' 1. Only the edge letter and the target offset differ.
                            If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"   '/position de la couleur sur le triangle 
                                couleur_triangle()
                                '/centrage de la forme grace au calcul de l'allonge et de l'espace pour trouver la position luy
                                If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left - 30) <= 10 And triangle28_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's g edge must carry colour 2 or 4. Its number
                                    ' goes to chiffre2g, which is paired with this tile's
                                    ' right-hand number chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_4.Top = ctrl.Top
                                        triangle28_4.Left = ctrl.Left - 30
                                        triangle28_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this case. The handler itself
                                        ' never reads it again.
                                        gauche = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Looks further left for a placed odd-suffixed tile exactly 30 to the left. Its d edge
            ' must carry colour 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact equality holds only because the snap above moved the
                                    ' tile to ctrl.Left - 30 exactly.
                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The upper neighbour check is the same as in case 1: exactly 53 above, b edge colour
            ' 1 or 4. It reuses chiffre4b, which is safe because only one case reaches the form
            ' per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap rejection as in case 1. It must run before the form is created, because
            ' a rejection returns without showing anything.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'envoi des calculs
            '/cas des triangles inférieurs 3
            If trg2 = 1 Then
                ' Builds the form for case 2. The snap pair is now chiffre2g with chiffre1d,
                ' instead of chiffre2d with chiffre1g.
                calculseul2 = New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Subtraction orders the pair by size. For example, chiffre2g 9 and chiffre1d
                    ' 7 give 9 - 7, while chiffre2g 3 gives 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in case 1. Randomize is called
                    ' again before each draw.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If


                ' Row 2 for case 2 pairs the far-left neighbour's d number with this tile's g
                ' number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else

                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 for case 2 is the upper neighbour pair, chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else

                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else

                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' These are the same "/" placeholders and disabled boxes for rows whose neighbour
                ' was not found.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                ' The total is disabled only when both extra rows are missing. With a single extra
                ' row, the total stays usable.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The nombrechiffre labels are applied as in case 1, limited to the rows that are
                ' present.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Case 3 runs only when neither side placement snapped. It tries to put the tile directly
        ' below a placed odd-suffixed tile, matching that tile's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This is the last chance to place the tile using the socle1 height
                            ' condition. If nothing matches here, the tile is sent back further
                            ' down.
                            If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"   '/position de la couleur sur le triangle 
                                couleur_triangle()
                                '/centrage de la forme grace au calcul de l'allonge et de l'espace pour trouver la position luy
                                If triangle28_4.Top - ctrl.Top - 53 <= 10 And triangle28_4.Top - ctrl.Top - 53 >= -10 And triangle28_4.Left - ctrl.Left <= 10 And triangle28_4.Left - ctrl.Left >= -10 Then
                                    ' The upper tile's b edge must carry colour 1 or 4. Its number
                                    ' goes to chiffre2b, which is paired with this tile's top
                                    ' number chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly 53 below the matched tile and disables the
                                        ' tile. The left and right neighbour checks that follow
                                        ' rely on this exact Top.
                                        triangle28_4.Top = ctrl.Top + 53
                                        triangle28_4.Left = ctrl.Left
                                        triangle28_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Looks for a placed odd-suffixed tile exactly 30 to the left on the same row. Its d
            ' edge must be colour 3 or 4, and its number goes to chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Looks for a placed odd-suffixed tile exactly 30 to the right. Its g edge must be
            ' colour 2 or 4, and its number goes to chiffre4g, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle28_4.Left + 30 = ctrl3.Left And triangle28_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check against placed even-suffixed tiles. A hit re-enables the tile
            ' and returns it to triangle28_1's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'envoi des calculs
            '/cas des triangles inférieurs 3
            If trg3 = 1 Then
                ' Builds the form for case 3. The row order is the upper pair, then the left pair,
                ' then the right pair.
                calculseul3 = New calculseul
                calculseul3.Show()

                ' Addition keeps neighbour-then-own order. For example, chiffre2b 4 with chiffre1h
                ' 8 shows 4 + 8.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first. For example, chiffre2b 4 and
                    ' chiffre1h 8 give 8 - 4.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Either operand may come first for multiplication. The result is the same,
                    ' only the display changes.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"

                End If

                ' Row 2 for case 3 uses the left neighbour pair chiffre3d and chiffre1g, following
                ' the same operation rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 for case 3 uses the right neighbour pair chiffre4g and chiffre1d. This is
                ' why case 3 fills chiffre4g rather than chiffre4b.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their result boxes disabled, as in the
                ' other two cases.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                ' Both side neighbours are missing, so the total box has nothing to combine and is
                ' disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the labels go on row 1 always and on rows 2 and 3
                ' only if those neighbours were found.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No case snapped, for example because no placed tile was within 10 or the tile was below
        ' the socle1 line. The tile is returned to triangle28_1's position, and the counter is
        ' left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_4.Top = triangle28_1.Top
            triangle28_4.Left = triangle28_1.Left
        End If
        'gestion des coups de triangles subis
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts one more successful placement and shows the new total in compteur. This line
            ' is reached only when no rejection path returned early.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        Exit Sub
    End Sub

End Class
