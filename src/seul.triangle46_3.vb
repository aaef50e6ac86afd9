' Handles the release of the draggable piece triangle46_3 inside Panel1 and decides whether it
' fits against a triangle already fixed on the board. A right click swaps the piece for
' triangle46_4. Otherwise the drop is tried in three placements, one after another: just right of
' a fixed triangle, just left of one, then just above one. The first placement that matches snaps
' the piece and disables it. After snapping, the piece's other sides are checked against exact
' neighbour positions, and a colour value accepts or rejects each contact. A new calculseul form
' then gets one arithmetic row per accepted side. Any rejected contact or occupied spot sends the
' piece back to triangle46_2's position and leaves early, while an accepted drop raises
' compteurtriangle.
Imports System.IO.Stream
Imports System.IO.StreamReader
Imports System.IO.FileStream
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Almost all the state used here (trg1 to trh3, the chiffre fields, couleur, operation, mul)
    ''' lives outside this method, so this handler both reads and overwrites values that other code
    ''' in seul can see.
    ''' </summary>
    Private Sub triangle46_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_3.MouseUpEvent
        ' A button value of 2 hides this piece and shows triangle46_4 in its place, then leaves at
        ' once, so none of the snapping below runs for that click.
        If e.button = 2 Then 'comme enregistremnet
            Me.triangle46_3.Visible = False
            Me.triangle46_4.Visible = True
            ' BringToFront keeps triangle46_4 above any other Panel1 control that overlaps the
            ' same spot.
            Me.triangle46_4.BringToFront()
            Exit Sub

        End If
        ' Value 1 clears _mouseDown and ends the drag. Any other button value skips this step but
        ' still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' At most one of these three forms is created per drop, because the second search runs
        ' only when trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim calcul, calcul2, calcul3 As calculseul
        ' The nine flags are reset on every drop so a result from an earlier drop cannot leak into
        ' this one. trg1, trg2 and trg3 record which snap placement succeeded, and the d and h
        ' flags record extra contacts found after the snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's own three sides. Each one is paired with the
        ' number taken from the neighbour touching that side when the calculseul rows are filled
        ' below.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 6 ''avec un chiffre pour le test
        ' a runs from 1 to 61 and b takes 2, 4 and 6, so only names with an even second part, such
        ' as triangle12_4, are tried as snap targets. Odd names are checked later for occupied
        ' spots.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Every built name costs a full pass over Panel1.Controls. A name with no matching
                ' control simply matches nothing and is skipped.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls 'analyse des triangles
                    If ctrl.Name = triangle Then 'triangle a gauche
                        ' Disabled controls are the fixed ones, since this handler disables
                        ' triangle46_3 itself when it snaps. The Top test keeps only triangles
                        ' whose top lies higher than socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "12_4" and couleur1 becomes "coul12_4d". The last
                            ' letter names the side being tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must already
                            ' hold the key for this control.
                            couleur_triangle()

                            ' The drop counts as touching when the piece lies within 10 px either
                            ' way of the spot 30 px right of ctrl at the same height. For ctrl at
                            ' Left 100, Top 200, a drop at Left 135, Top 205 gives 135-130 = 5 and
                            ' 205-200 = 5, so it snaps.
                            If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And (triangle46_3.Left - (ctrl.Left + 30) <= 10 And triangle46_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 accepts a contact here. Any other value
                                ' rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then '"Cette couleur2 sert juste à changer la couleur du triangle transparent suivant la couleur du triangle en cours a=7,c=6,e=1,g=2.
                                    ' The same key is placed in chiffre before chiffrage is
                                    ' called, and whatever chiffred then holds is kept as
                                    ' chiffre2d for the first calculseul row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'ici le triangle en cours donc d car deplacement a qu droite.
                                    chiffrage()
                                    chiffre2d = chiffred




                                    ' The snap copies ctrl's Top and Left plus 30, so in the
                                    ' example the piece moves from 135,205 to 130,200. That exact
                                    ' grid position is what the equality tests further down rely
                                    ' on.
                                    Me.triangle46_3.Top = ctrl.Top
                                    Me.triangle46_3.Left = ctrl.Left + 30

                                    ' From here on the piece also satisfies the Enabled = False
                                    ' tests used on other controls.
                                    triangle46_3.Enabled = False
                                    ' The loops carry on after a match, so a later matching
                                    ' control would overwrite the snap position and chiffre2d.
                                    trg1 = 1


                                Else


                                    ' A rejected colour sends the piece back to triangle46_2's
                                    ' position and exits. No form opens and compteurtriangle stays
                                    ' unchanged.
                                    Me.triangle46_3.Top = triangle46_2.Top
                                    Me.triangle46_3.Left = triangle46_2.Left


                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next


        Next


        ' With the piece snapped, this pass looks for a fixed triangle exactly 30 px to its right
        ' at the same Top.
        If trg1 = 1 Then 'triangle a droite
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Me.Panel1.Controls 'analyse des triangles
                        If ctrl2.Name = triangle2 Then 'triangle a droite
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the neighbour's key for the side facing the
                                ' piece. For example, triangle7_2 gives "coul7_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Only an exact offset counts here, unlike the ±10 px window used
                                ' for the first contact.
                                If Me.triangle46_3.Left + 30 = ctrl2.Left And Me.triangle46_3.Top = ctrl2.Top Then


                                    ' Every couleur from 1 to 4 is accepted on this side. Any
                                    ' other value, for example 0, rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'ici le triangle en cours donc d car deplacement a qu droite.
                                        chiffrage()
                                        ' chiffre3g becomes an operand of the second calculseul
                                        ' row, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Rejection undoes the earlier snap and re-enables the
                                        ' piece so it can be dragged again.
                                        Me.triangle46_3.Top = triangle46_2.Top
                                        Me.triangle46_3.Left = triangle46_2.Left


                                        triangle46_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' This pass checks for a fixed triangle exactly 53 px below the piece in the same column,
        ' which supplies the third row.
        If trg1 = 1 Then 'triangle en haut
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls 'analyse des triangles
                        If ctrl3.Name = triangle3 Then 'triangle a droite
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With the piece at Top 200, a triangle at Top 253 with the same
                                ' Left qualifies. One at Top 252 does not.
                                If Me.triangle46_3.Top + 53 = ctrl3.Top And Me.triangle46_3.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 accepts a contact across this bottom
                                    ' edge.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'ici le triangle a gauche du triangle en cours
                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in the third
                                        ' calculseul row.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        Me.triangle46_3.Top = triangle46_2.Top
                                        Me.triangle46_3.Left = triangle46_2.Left


                                        triangle46_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If


        ' This pass uses odd second parts 1, 3 and 5, so it covers names such as triangle46_3 that
        ' the snap searches skip. A disabled control at exactly the same spot means the place is
        ' already taken.
        For h = 1 To 61 'reze le triangle roze vers zero
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself. It is now disabled and
                            ' would otherwise always match its own position and be sent back.
                            If Me.triangle46_3.Top = ctrl4.Top And Me.triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then

                                ' The piece is re-enabled and returned to triangle46_2, and the
                                ' handler leaves before any form opens.
                                triangle46_3.Enabled = True

                                Me.triangle46_3.Top = triangle46_2.Top
                                Me.triangle46_3.Left = triangle46_2.Left


                                triangle46_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Reaching here with trg1 = 1 means every contact test passed, so the first calculseul
        ' form is opened and filled.
        If trg1 = 1 Then 'reendu
            calcul = New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" on every accepted drop, the same way in
            ' all three blocks.
            Me.Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves the first row as the new form created it.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first. With chiffre2d = 2 and chiffre1g = 3 the
                ' row reads 3 - 2, not 2 - 3.
                If (chiffre2d > chiffre1g) Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd returns values from 0 up to but not including 1, so each operand order is
                ' about equally likely for a product.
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
                ' Division uses the same larger-first rule as subtraction, so with chiffre2d = 6
                ' and chiffre1g = 3 the row reads 6 : 3.
                If (chiffre2d > chiffre1g) Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's chiffre3g with chiffre1d under the same
            ' ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre3g > chiffre1d) Then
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
                    If (chiffre3g > chiffre1d) Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4h > chiffre1b) Then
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
                    If (chiffre4h > chiffre1b) Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no accepted neighbour shows "/" in its operands and its answer box is
            ' disabled, so only rows that hold numbers can be typed in.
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
            ' When only the first row is active, the total box is also set to "/" and disabled.
            ' One extra row is enough to keep it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets nombrechiffre as a prefix,
            ' so nombrechiffre 3 gives "3 x". Rows shown as "/" get no prefix.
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


        ''triangle a gauche
        If trg1 = 0 Then
            ' No contact was found with a triangle on the piece's left, so the mirror case is
            ' tried: the piece sitting about 30 px left of a fixed triangle.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls 'analyse des triangles
                        If ctrl.Name = triangle Then 'triangle a gauche
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This block keys the first neighbour with "g" and accepts couleur
                                ' 1 to 4, the reverse of the first block's "d" key with only 1 or
                                ' 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 px window, now centred on ctrl.Left - 30.
                                ' For ctrl at Left 100, a drop at Left 65 gives 65-70 = -5, which
                                ' is inside the window.
                                If Me.triangle46_3.Top - ctrl.Top <= 10 And Me.triangle46_3.Top - ctrl.Top >= -10 And Me.triangle46_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle46_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then '"Cette couleur2 sert juste à changer la couleur du triangle transparent suivant la couleur du triangle en cours a=7,c=6,e=1,g=2.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'ici le triangle en cours donc g car deplacement a gauche.
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle46_3.Top = ctrl.Top
                                        ' In that example the piece snaps to Left 70 at ctrl's
                                        ' Top.
                                        Me.triangle46_3.Left = ctrl.Left - 30

                                        triangle46_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. It is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        ' Rejection here exits without touching Enabled, because
                                        ' the piece is disabled only on a successful snap.
                                        Me.triangle46_3.Top = triangle46_2.Top
                                        Me.triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This pass looks for a fixed triangle exactly 30 px left of the snapped piece, keyed
            ' with "d" and accepting only couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Me.Panel1.Controls 'analyse des triangles
                            If ctrl2.Name = triangle2 Then 'triangle a droite
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If Me.triangle46_3.Left - 30 = ctrl2.Left And Me.triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'ici le triangle en cours donc d car deplacement a qu droite.
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second row
                                            ' of calcul2.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            Me.triangle46_3.Top = triangle46_2.Top
                                            Me.triangle46_3.Left = triangle46_2.Left


                                            triangle46_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' This is the same bottom-edge check as in the first block, feeding chiffre4h and
            ' trh2.
            If trg2 = 1 Then 'triangle en haut
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls 'analyse des triangles
                            If ctrl3.Name = triangle3 Then 'triangle a droite
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If Me.triangle46_3.Top + 53 = ctrl3.Top And Me.triangle46_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" 'ici le triangle en cours donc d car deplacement a qu droite.
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle46_3.Top = triangle46_2.Top
                                            Me.triangle46_3.Left = triangle46_2.Left


                                            triangle46_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' The occupied-spot pass must run after the snap, because it compares against the
            ' piece's new position.
            For h = 1 To 61 'reze le triangle roze vers zero
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle46_3.Top = ctrl4.Top And Me.triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    Me.triangle46_3.Top = triangle46_2.Top
                                    Me.triangle46_3.Left = triangle46_2.Left


                                    triangle46_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The second form mirrors the first, but it pairs chiffre2g with chiffre1d and
            ' chiffre3d with chiffre1g, since the sides are swapped.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Me.Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 4 and chiffre1d = 2 the row shows 4 - 2. With chiffre2g = 1
                    ' it shows 2 - 1 instead.
                    If (chiffre2g > chiffre1d) Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This uses the same random choice of operand order as the first form, so two
                    ' drops with equal numbers can show a product in either order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If
                ' The second row of calcul2 is filled only when a left-hand neighbour was
                ' accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4h > chiffre1b) Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4h > chiffre1b) Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Rows of calcul2 without an accepted neighbour get the same "/" placeholders and
                ' disabled boxes.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix rule is applied only to rows that hold numbers, as in the first form.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' A vertical contact is tried only when neither side search snapped, which keeps the count
        ' of opened forms to at most one.
        If trg1 = 0 And trg2 = 0 Then 'triangle en bas
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls 'analyse des triangles
                        If ctrl.Name = triangle Then 'triangle a gauche
                            ' Candidates must again be disabled and at least one triangle height
                            ' above socle1.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 px above ctrl in the same column. For
                                ' ctrl at Top 300, Left 100, a drop at Top 250, Left 104 gives
                                ' 250-300+53 = 3 and 104-100 = 4, both within 10.
                                If Me.triangle46_3.Top - ctrl.Top + 53 <= 10 And Me.triangle46_3.Top - ctrl.Top + 53 >= -10 And Me.triangle46_3.Left - ctrl.Left <= 10 And Me.triangle46_3.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 2 or 4 accepts this vertical contact, matching
                                    ' the bottom checks in the other blocks.
                                    If couleur = 2 Or couleur = 4 Then '"Cette couleur2 sert juste à changer la couleur du triangle transparent suivant la couleur du triangle en cours a=7,c=6,e=1,g=2.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'ici le triangle en cours donc g car deplacement a gauche.
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' In the example the piece snaps to Top 247, Left 100,
                                        ' directly above ctrl.
                                        Me.triangle46_3.Top = ctrl.Top - 53
                                        Me.triangle46_3.Left = ctrl.Left

                                        triangle46_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        Me.triangle46_3.Top = triangle46_2.Top
                                        Me.triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' From the snapped spot, a fixed triangle exactly 30 px to the left is checked with
            ' the "d" key, accepting couleur 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Me.Panel1.Controls 'analyse des triangles
                            If ctrl2.Name = triangle2 Then 'triangle a droite
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If Me.triangle46_3.Left - 30 = ctrl2.Left And Me.triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'ici le triangle en cours donc d car deplacement a qu droite.
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            Me.triangle46_3.Top = triangle46_2.Top
                                            Me.triangle46_3.Left = triangle46_2.Left


                                            triangle46_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' Next, a fixed triangle exactly 30 px to the right is checked with the "g" key,
            ' accepting any couleur from 1 to 4. A match here also sets trd3.
            If trg3 = 1 Then 'triangle en haut
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls 'analyse des triangles
                            If ctrl3.Name = triangle3 Then 'triangle a droite
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If Me.triangle46_3.Left + 30 = ctrl3.Left And Me.triangle46_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'ici le triangle en cours donc d car deplacement a qu droite.
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle46_3.Top = triangle46_2.Top
                                            Me.triangle46_3.Left = triangle46_2.Left


                                            triangle46_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' This occupied-spot pass for the vertical snap exits before the form opens when
            ' another odd-named disabled triangle shares the exact spot.
            For h = 1 To 61 'reze le triangle roze vers zero
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle46_3.Top = ctrl4.Top And Me.triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    Me.triangle46_3.Top = triangle46_2.Top
                                    Me.triangle46_3.Left = triangle46_2.Left


                                    triangle46_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            'rezo disparus
            If trg3 = 1 Then
                ' The first row of the third form pairs chiffre2h, taken from the triangle below,
                ' with chiffre1b.
                calcul3 = New calculseul
                calcul3.Show()
                Me.Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h = 8 and chiffre1b = 6 the row reads 8 - 6. If chiffre2h is 6
                    ' or less, chiffre1b comes first.
                    If (chiffre2h > chiffre1b) Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If (chiffre2h > chiffre1b) Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d with chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If (chiffre3d > chiffre1g) Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' The third row follows the same pattern, with chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4h > chiffre1b) Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4h > chiffre1b) Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows of calcul3 get the same "/" placeholders, and their answer boxes are
                ' disabled.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Any of the three snaps counts as a placed triangle, so compteurtriangle goes up by one
        ' and is shown in compteur. Rejected drops have already left through Exit Sub and are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle

        End If

        ' A drop that touched nothing is also returned to triangle46_2's position. Enabled is not
        ' changed here, since only a snap disables the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle46_3.Top = triangle46_2.Top
            Me.triangle46_3.Left = triangle46_2.Left

        End If


    End Sub
End Class
