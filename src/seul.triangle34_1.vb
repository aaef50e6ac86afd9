' Handles the release of the draggable piece triangle34_1. It tries to snap the piece next to a
' placed piece whose facing edge has a compatible color, then checks the piece's other edges
' against neighbours, and on success opens a calculseul form with one arithmetic row per matched
' edge. Three placement cases run in a fixed order: anchor on the piece's left, anchor on its
' right, then anchor below it. Each later case runs only when the earlier ones found no anchor,
' and each sets its own tr flags. couleur_triangle() and chiffrage() supply colors and numbers;
' couleur1 or chiffre is set before each call, and couleur or chiffreg, chiffred or chiffreh is
' read after it. A disabled control counts as placed, and a rejected drop sends triangle34_1 back
' to triangle34_2's Top and Left.
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' e.button is the mouse button of the release: 1 is the left button and 2 the right button, as
    ''' the two tests below use them.
    ''' </summary>
    Private Sub triangle34_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_1.MouseUpEvent
        ' Button 2 hides this piece and brings triangle34_2 to the front in its place. The placement
        ' checks below do not run after this. Button 1 ends the drag.
        If e.button = 2 Then
            ' The right-click swap leaves the tr flags, compteur and compteurtriangle untouched,
            ' so nothing is placed or counted. triangle34_2's Top and Left are also the home
            ' position used below whenever a drop is rejected.
            triangle34_1.Visible = False
            triangle34_2.Visible = True
            triangle34_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2 still runs the placement checks
        ' below, and _mouseDown keeps its previous value.
        If e.button = 1 Then _mouseDown = False
        ' en dessous les variables vont dire les triangles qui sont positionnés
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers for its g, d and b sides are 8, 3 and 2. They are reset on
        ' every release and paired with the neighbours' numbers in the calculseul rows.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 2
        ' Déplacement du triangle sur les triangles qui ont une même couleur (à gauche)
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 the name is "triangle12_4". Mid from position 9 drops the
                ' eight letters of "triangle", so the key built below becomes "coul12_4d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a placed piece. The second test skips
                        ' anchors whose Top is not at least one triangle1_1 height above socle1's
                        ' Top; the neighbour scans further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call and refers to the anchor's d
                            ' edge. That edge faces the piece when the piece sits 30 pixels to the
                            ' anchor's right.
                            couleur_triangle()
                            ' The drop is accepted within ±10 pixels of the snap point (anchor
                            ' Top, anchor Left + 30). Example: anchor at Left 100, Top 200, and
                            ' the piece released at Left 137, Top 195. Then 137 − 130 = 7 and 195
                            ' − 200 = −5, both inside the window.
                            If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left + 30) <= 10 And triangle34_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colors 1 and 4 fit this edge. Any other color at the snap
                                ' point rejects the drop at once, even if an anchor later in the
                                ' scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after chiffrage() and copied at once
                                    ' into chiffre2d, which is the value the first calculseul row
                                    ' shows.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact position, and the neighbour checks
                                    ' below depend on it because they compare with = rather than a
                                    ' tolerance. Disabling the piece marks it as placed.
                                    triangle34_1.Top = ctrl.Top
                                    triangle34_1.Left = ctrl.Left + 30
                                    triangle34_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the piece jumps back to triangle34_2's position.
                                    ' The handler ends without a calculation window or a count.
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Déplacement du triangle sur les triangles qui ont une même couleur (à droite)
        If trg1 = 1 Then
            ' This block runs only after the snap. It looks for a placed piece exactly 30 pixels
            ' further right at the same Top and compares that piece's g edge. No socle1 limit
            ' applies here.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because triangle34_1 has just been snapped.
                                ' With the anchor at Left 100 the piece sits at 130, so this
                                ' neighbour must sit at 160.
                                If triangle34_1.Left + 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                    ' Colors 3 and 4 fit a g edge. A mismatch undoes the
                                    ' placement: the piece returns to triangle34_2's position and
                                    ' is re-enabled, which clears the placed mark set at the snap.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculseul row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Déplacement du triangle sur les triangles qui ont une même couleur (en haut)
        If trg1 = 1 Then
            ' The neighbour tested here has the same Left and a Top exactly 53 pixels greater, and
            ' its h edge is compared. 53 is the same vertical offset the third case uses when it
            ' snaps to ctrl.Top − 53.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then
                                    ' Colors 2 and 4 fit an h edge. chiffre4h feeds the third
                                    ' calculseul row, paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard. If any disabled odd-numbered control (triangleN_1, _3, _5) sits at
        ' exactly the same Top and Left, the drop is undone. triangle34_1 is itself one of these
        ' names and is disabled after a snap, so it is excluded by name; otherwise every
        ' successful snap would be rejected against itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                triangle34_1.Enabled = True
                                triangle34_1.Top = triangle34_2.Top
                                triangle34_1.Left = triangle34_2.Left
                                triangle34_1.Enabled = True
                                ' Exiting here skips the calculation window and the counter, even
                                ' though tr flags were already set above.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each accepted drop and filled after Show(). The
        ' handler keeps only a local reference to it. Timer2 is started and valide.Text set to "1"
        ' only when such a window opens.
        If trg1 = 1 Then
            Dim calculseul As New calculseul()
            calculseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is +, 2 is −, 3 is x and 4 is :. Row 1 pairs the
            ' anchor's d number chiffre2d with this piece's g number 8. For any other operation
            ' value, the row-1 labels keep what the new form gave them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first. For example,
                ' chiffre2d = 5 gives 8 − 5, and chiffre2d = 9 gives 9 − 8. Equal values take the
                ' Else branch and give 8 − 8.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd() * 2 + 1 lies in [1, 3), so Int gives 1 or
                ' 2 with equal chance and the two factors appear in random order.
                Randomize() : mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering rule as subtraction. For example, 2 and 8 are
                ' shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this piece's d number 3 under the same sign and ordering rules; for example,
            ' chiffre3g = 7 under subtraction gives 7 − 3.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so the factor order of one row does not
                    ' depend on another.
                    Randomize() : mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the neighbour 53 pixels lower matched. It pairs chiffre4h
            ' with this piece's b number 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' Rows without a matched neighbour show "/" in both number labels and in the result
            ' box, and the result box is disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total is disabled only when row 1 is the sole filled row. With one or two extra
            ' rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's factor labels get nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3/m4 only with the second row and m5/m6
            ' only with the third.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second case, which runs only when the first found no anchor: the piece is dropped on a
        ' placed piece's left side. The anchor's g edge must be color 3 or 4, and its number
        ' becomes chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The snap point is (anchor Top, anchor Left − 30) with a ±10
                                ' pixel window. Example: an anchor at Left 100, Top 200 gives Left
                                ' 70. A release at Left 75, Top 208 is off by 5 and 8, so it is
                                ' accepted.
                                If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left - 30) <= 10 And triangle34_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_1.Top = ctrl.Top
                                        triangle34_1.Left = ctrl.Left - 30
                                        triangle34_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now at anchor Left − 30, this scan looks for a placed piece another
            ' 30 pixels to the left at the same Top. It compares that piece's d edge (colors 1 or
            ' 4) and stores its number in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same lower-neighbour check as in the first case, setting trh2 instead of
            ' trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as in the first case, applied at the left-side snap
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the second case mirror the first with the piece's sides swapped. Row 1
            ' pairs chiffre2g with the d number 3, row 2 pairs chiffre3d with the g number 8, and
            ' row 3 pairs chiffre4h with 2.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' As in the first case, rows without a match show "/" and have their result boxes
                ' disabled.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third case, which runs only when neither side anchor was found: the piece snaps 53
        ' pixels above a placed piece at the same Left, within ±10 pixels. Example: anchor Top 300
        ' and release Top 250 give 250 − 300 + 53 = 3, which is accepted, and the piece moves to
        ' Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_1.Top - ctrl.Top + 53 <= 10 And triangle34_1.Top - ctrl.Top + 53 >= -10 And triangle34_1.Left - ctrl.Left <= 10 And triangle34_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge must be color 2 or 4, and chiffre2h
                                    ' takes its number.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle34_1.Top = ctrl.Top - 53
                                        triangle34_1.Left = ctrl.Left
                                        triangle34_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap above the anchor, this scan looks for a side neighbour 30 pixels to
            ' the left at the same Top. It tests that piece's d edge with colors 1 or 4 and stores
            ' chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This scan looks for a side neighbour 30 pixels to the right at the same Top and
            ' tests its g edge with colors 3 or 4. A match sets chiffre3g and trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_1.Left + 30 = ctrl3.Left And triangle34_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard again, applied at the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the third case: row 1 pairs the lower anchor's h number chiffre2h with this
            ' piece's b number 2. When trd3 is set, row 2 pairs chiffre3d with the g number 8.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are marked "/" with disabled result boxes, and the total is
                ' disabled when only row 1 is filled.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts accepted drops. It is reached only when no rejection or overlap
        ' exit ended the handler earlier, and the new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any of the three cases, so the piece goes back to triangle34_2's
        ' position. No snap happened in this call, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_1.Top = triangle34_2.Top
            triangle34_1.Left = triangle34_2.Left
        End If
    End Sub
End Class
