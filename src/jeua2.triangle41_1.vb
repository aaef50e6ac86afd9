' Handles the mouse release on tile triangle41_1 inside Panel1. A right release swaps the tile for
' triangle41_2; any other release tries to snap it beside a tile that is already placed, which the
' code recognises by Enabled = False. Three searches are tried in turn, each with its own offset
' from an anchor tile, and each then looks for more neighbours at exact offsets. Edge values are
' fetched through couleur_triangle and chiffrage, which share couleur1, couleur, chiffre and
' chiffreg/chiffred/chiffreh with this handler. A snap opens a calculseul window with operand
' pairs for the current operation and adds one to compteurtriangle; a rejection puts the tile back
' on triangle41_2's position.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms



Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every release over triangle41_1. The three placement passes run in a fixed order:
    ''' the second runs only if the first found no anchor (trg1 = 0), and the third only if neither
    ''' of the first two did. Every early Exit Sub skips the counter update at the end.
    ''' </summary>
    Private Sub triangle41_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_1.MouseUpEvent
        ' Right button: this tile is hidden and triangle41_2 is shown in front in its place. The
        ' placement search below does not run after a right release.
        If e.button = 2 Then 'example bouton droit si on utilise la fleche de droite 
            triangle41_1.Visible = False
            triangle41_2.Visible = True
            triangle41_2.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left one, and only it clears _mouseDown. Any button other than 2,
        ' including the middle one, falls through into the placement search.
        If e.button = 1 Then 'bouton clique gauche relache pour clique sur le triangle 
            _mouseDown = False
        End If


        ' The nine neighbour flags are not local to this handler, so all of them are cleared on
        ' every release. Without this, values left from an earlier drop would steer the passes and
        ' the final counter check below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed figures of this tile's own edges. In the calcul window, chiffre1g is
        ' paired with chiffre2d or chiffre3d, chiffre1d with chiffre3g or chiffre2g, and chiffre1b
        ' with chiffre4h or chiffre2h.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 1
        ' First pass: the anchor is a placed tile whose right side this tile would join. Names are
        ' rebuilt as "triangle" & a & "_" & b, with a from 1 to 61 and b in 2, 4 or 6, so
        ' odd-indexed tiles such as this one are never anchors. Each name costs a full scan of
        ' Panel1.Controls.
        For a = 1 To 61 Step 1 'debut de la recherche de la droite juste place pour voire si le triangle 1 et 3eme ligne bas a mis en place 

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b 'triangle de la droite 
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' The anchor must also sit higher than socle1.Top minus one tile height. A
                        ' placed tile lower than that is never used as an anchor in any pass.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on test si on a le droit d'ajout un triangle 
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 yields couleur1 = "coul12_4d". The length 12 only caps
                            ' the copy; Mid returns fewer characters when fewer remain. couleur is
                            ' tested right after the call, so the value it holds then decides the
                            ' join.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'colorie le triangle pour la droite
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5. Both are
                            ' inside the window, so the tile snaps to Left 230, Top 100.
                            If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left + 30) <= 10 And triangle41_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts a join on this side. Any other
                                ' value rejects the drop at the first tile found inside the
                                ' window, even if a later anchor in the scan would have fitted.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'chiffre du triangle 
                                    ' chiffre names the same edge as couleur1, and after chiffrage
                                    ' the figure is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' After the snap the tile sits at the anchor's exact
                                    ' coordinates, which the later neighbour searches compare with
                                    ' strict equality. Enabled = False marks it as placed, by the
                                    ' same test this handler uses to recognise anchors.
                                    triangle41_1.Top = ctrl.Top
                                    triangle41_1.Left = ctrl.Left + 30
                                    triangle41_1.Enabled = False
                                    trg1 = 1 'mise en place du triangle 
                                Else
                                    ' On rejection the tile returns to triangle41_2's position and
                                    ' the handler ends without a window or a count. Enabled is not
                                    ' touched here, unlike in the later rejections.
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Second step of pass one, only after a snap: look for a placed tile exactly 30 pixels to
        ' the right at the same Top, and read its "g" edge.
        If trg1 = 1 Then 'recherche du triangle droit de la 2eme bande

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"  'colorie le triangle choisi
                                couleur_triangle()
                                If triangle41_1.Left + 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then 'test du triangle 
                                    ' Only couleur 2 or 4 accepts this join. Any other value
                                    ' undoes the snap, sets Enabled back to True (reversing the
                                    ' Enabled = False from the snap) and returns.
                                    If couleur = 2 Or couleur = 4 Then 'chiffre du triangle 
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g is later paired with chiffre1d in the window's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                        
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If


                        End If

                    Next
                Next
            Next
        End If
      
        ' Third step of pass one: look for a placed tile directly below, whose Top is exactly this
        ' Top + 53 at the same Left, and read its "h" edge. Only couleur 1 or 4 accepts it; the
        ' figure goes to chiffre4h, which the third row pairs with chiffre1b.
        If trg1 = 1 Then 'on cherche le triangle haut gauche 
 
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"     'colorie triangle haut gauche 
                                couleur_triangle()
                                If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then ' chiffre du triangle 
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                        
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not a snap happened. If any placed odd-indexed tile sits
        ' at exactly this tile's Top and Left, the drop is undone and the handler returns. The
        ' name test excludes triangle41_1 itself, which is odd-indexed and disabled once snapped.
        ' Because this check comes before the window is built, an overlap cancels both the window
        ' and the counter even when trg1 is 1.
        For h = 1 To 61 Step 1 'recherche le triangle sans le mettre en place et qui demande en indice 
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                ' Enabled is set to True both before and after the move; the tile
                                ' ends enabled either way.
                                triangle41_1.Enabled = True
                                triangle41_1.Top = triangle41_2.Top
                                triangle41_1.Left = triangle41_2.Left
                                triangle41_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next
            Next
        Next
        ' A calculseul window is built only when the first pass snapped. Each row pairs a
        ' neighbour's figure with this tile's matching figure, under a sign chosen by operation.
        ' If operation is not 1 to 4, this code leaves the first row's operands and signs unset.
        If trg1 = 1 Then 'cherche les triangles pendant la somme

            Dim calcul As calculseul
            calcul = New calculseul

            ' Show is non-modal, so the handler keeps filling the window after it is already
            ' visible. Each snapping release opens its own new window.
            calcul.Show()

            ' Addition keeps a fixed order: the neighbour's figure first, then this tile's.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so the difference is never negative.
                ' Example: chiffre2d = 3 and chiffre1g = 1 give 3 - 1. On a tie the Else branch
                ' runs, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with even odds. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first. Randomize reseeds from the system timer before each draw.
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
                ' Division orders its operands the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same ordering rules as the first row.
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
            ' The third row is filled only when a tile below was found. It pairs chiffre4h with
            ' chiffre1b under the same rules.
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
            ' When a neighbour is missing, its row shows "/" in both operand boxes and in the
            ' result box, and the result box is disabled.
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
            ' The total is disabled only when both extra rows are missing, which leaves the first
            ' row as the only operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". m1 and m2 belong to the first row, which always exists in this
            ' branch.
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
        ' Second pass, run only when no right-side anchor was found. The tile is tried on the left
        ' of an anchor, around (ctrl.Left - 30, ctrl.Top). The anchor's "g" edge is read, and only
        ' couleur 2 or 4 accepts it.
        If trg1 = 0 Then ' si aucun triangle de la 2 bande et la 3eme on fait la rechercher gauche 


            For a = 1 To 61 Step 1 'moins une place sur la ligne droite 

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 window, mirrored to the left. Example: an
                                ' anchor at Left 200 and a drop at Left 165 give 165 − 170 = −5,
                                ' which is inside, so the tile snaps to Left 170 at the anchor's
                                ' Top.
                                If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left - 30) <= 10 And triangle41_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg ' on recupere la valeur du triangle 
                                        triangle41_1.Top = ctrl.Top
                                        triangle41_1.Left = ctrl.Left - 30
                                        triangle41_1.Enabled = False
                                        trg2 = 1 'triangle de la 2 bande mis 
                                        gauche = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' After a left-side snap, the further neighbour is the tile exactly 30 pixels to the
            ' left at the same Top. Its "d" edge accepts couleur 1 to 4 and fills chiffre3d, which
            ' is later paired with chiffre1g.
            If trg2 = 1 Then 'on fait de une recherchecomme pour la droite 

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next
                Next
            End If

            ' The tile below is searched as in the first pass: Top + 53 at the same Left, "h"
            ' edge, couleur 1 or 4. A match fills chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in the first pass. When trg2 is 0 the tile has not
            ' moved, so it is compared at its drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' The window is built as in the first pass, but its first row pairs chiffre2g with
            ' chiffre1d and its second row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first, as before: chiffre2g = 2 and chiffre1d = 5 give 5 - 2.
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
                ' As in the first pass, each row without a neighbour shows "/" and its result box
                ' is disabled.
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

        ' Third pass, run only when neither side snapped. The anchor is a placed tile below this
        ' one, and its "h" edge is read, accepting only couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is ctrl.Top - 53. Example: an anchor at Top 300
                                ' and a drop at Top 250 give 250 − 300 + 53 = 3, which is inside
                                ' ±10, so the tile snaps to Top 247 at the anchor's Left. Left
                                ' must also be within ±10.
                                If triangle41_1.Top - ctrl.Top + 53 <= 10 And triangle41_1.Top - ctrl.Top + 53 >= -10 And triangle41_1.Left - ctrl.Left <= 10 And triangle41_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre2h feeds the first row of the window, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle41_1.Top = ctrl.Top - 53
                                        triangle41_1.Left = ctrl.Left
                                        triangle41_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Side neighbours of the new position are searched next, starting with the tile
            ' exactly 30 pixels to the left. Its "d" edge accepts couleur 1 to 4 and fills
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' Next comes the tile exactly 30 pixels to the right. Its "g" edge accepts only
            ' couleur 2 or 4 and fills chiffre3g. This search also sets trd3, not trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_1.Left + 30 = ctrl3.Left And triangle41_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next


            ' The first row pairs chiffre2h with chiffre1b. The second row, filled when trd3 is 1,
            ' reads chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul

                calcul.Show()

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
                ' No step of this handler sets trh3 after its reset at the start, so in this pass
                ' the third row takes the "/" branch below.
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
        ' The counter grows by one for each release that snaps in any pass and reaches this point;
        ' every Exit Sub above skips it. compteur then displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass snapped, the tile returns to triangle41_2's position, the same place every
        ' rejection sends it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_1.Top = triangle41_2.Top
            triangle41_1.Left = triangle41_2.Left
        End If

    End Sub



End Class
