' Runs when a mouse button is released over the piece triangle51_1. It tries to snap the piece
' beside a fixed piece on its left, then on its right, then above one, checking neighbour edge
' colours through couleur_triangle and reading their numbers through chiffrage. The flags trg, trd
' and trh record which placement and which extra neighbours matched. The chiffre fields carry the
' numbers found in the scans to the calculseul form that opens on success. A colour mismatch or an
' overlap sends the piece back to triangle51_2's position and leaves; a successful drop adds one
' to the counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every release other than code 2 runs the same sequence. The left-side scan comes first, the
    ''' right-side scan runs only if the left one failed, and the top scan only if both failed. Then
    ''' comes the counter step, or the return step if nothing snapped. Each successful placement
    ''' opens its own calculseul form, filled from the chiffre fields its scans set.
    ''' </summary>
    Private Sub triangle51_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_1.MouseUpEvent
        ' Code 2 swaps the visible piece for triangle51_2 and brings it to the front. The placement
        ' scan does not run afterwards on triangle51_1.
        If e.button = 2 Then
            triangle51_1.Visible = False
            triangle51_2.Visible = True
            triangle51_2.BringToFront()
            Exit Sub
        End If
        ' Code 1 ends the drag state held in _mouseDown. Any other code except 2 skips this step
        ' but still runs all the placement scans below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this method, so they keep their values from the
        ' previous drop. Clearing them first stops an old success from reopening the calculator or
        ' bumping the counter. trg1, trg2 and trg3 mark the main placement (left, right, top); trd
        ' and trh mark the extra neighbours found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers of this piece, one per edge. Each is later paired with the number read
        ' from the neighbour it touches: chiffre1g, chiffre1d or chiffre1b goes into the
        ' calculator beside the placed number.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 4
        'validation du triangle 51 posé en gauche
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the 'triangle' prefix: for triangle12_4 it
                        ' yields '12_4', so couleur1 becomes 'coul12_4d'. couleur1 is set before
                        ' couleur_triangle() and couleur is tested after it, so this order must be
                        ' kept.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"   'on place la couleur d par conventionn
                        couleur_triangle()
                        ' Snap tolerance of 10 px each way around the spot 30 px right of the
                        ' candidate. Example: a candidate at Left 100, Top 200 and a piece dropped
                        ' at Left 136, Top 195 give offsets 6 and -5. Both are in range, so the
                        ' piece is moved to exactly Left 130, Top 200.
                        If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left + 30) <= 10 And triangle51_1.Left - (ctrl.Left + 30) >= -10 Then
                            ' On this edge any colour value from 1 to 4 is accepted; any other
                            ' value within tolerance rejects the whole drop.
                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                ' chiffre takes the same key as couleur1 and chiffred is read
                                ' right after chiffrage(). The value is stored in chiffre2d, which
                                ' later pairs with chiffre1g on the first calculator line.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred
                                triangle51_1.Top = ctrl.Top
                                triangle51_1.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed, the same state the scans
                                ' use to recognise fixed pieces. The loop does not stop here, so
                                ' later candidates are still compared with the new position.
                                triangle51_1.Enabled = False
                                trg1 = 1     'on crée une variable de contrôle
                            Else
                                ' Rejection: the piece goes back to triangle51_2's position and
                                ' the method ends, so no calculator opens and the counter does not
                                ' change.
                                triangle51_1.Top = triangle51_2.Top
                                triangle51_1.Left = triangle51_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'Fin de la validation du triangle 51 posé en gauche
        'validation de la droite lorsqu'un triangle 51 a été posé à gauche
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right is read on its g edge, and only
                                ' colours 3 or 4 are accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_1.Left + 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only adds the second calculator line; chiffre3g is
                                        ' later paired with chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        ' Enabled is set back to True because the left snap had
                                        ' disabled the piece. Without it the returned piece would
                                        ' stay in the disabled state that marks placed pieces.
                                        triangle51_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'FIN de la validation de la droite lorsqu'un triangle 51 a été posé à gauche
        'validation des chiffres lorsqu'un triangle 51 est posé à gauche dans l'unité du dessus
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by the trh1, trh2 and trh3 lines and
                                        ' is read only when the matching trh flag is 1. A value
                                        ' left from an earlier drop is therefore never shown
                                        ' without a fresh match.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        triangle51_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'FIN de la validation des chiffres lorsqu'un triangle 51 est posé à gauche dans l'unité du dessus
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle51_1 itself is in this set
                            ' (h = 51, i = 1) and is disabled after a successful snap, so it would
                            ' otherwise match itself and undo every placement.
                            If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                triangle51_1.Enabled = True
                                triangle51_1.Top = triangle51_2.Top
                                triangle51_1.Left = triangle51_2.Left
                                triangle51_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A left placement opens a new calculseul form, starts Timer2 and writes 1 into valide,
        ' all before the operand boxes are filled. operation picks the sign: 1 gives +, 2 gives -,
        ' 3 gives x, 4 gives :. Any other value leaves the first line's boxes as the form sets
        ' them.
        If trg1 = 1 Then
            Dim calcul2calcul As New calculseul            'ouvrir le calculateur
            calcul2calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            ' For addition the placed number is always shown first.
            If operation = 1 Then
                calcul2calcul.chiffre1.Text = chiffre2d    'chiffre placé
                calcul2calcul.chiffre2.Text = chiffre1g    'chiffre dans calculateur
                calcul2calcul.signe1.Text = "+"
            Else
            If operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: chiffre2d 3 and chiffre1g 1 give '3 - 1'. On a tie the Else
                ' branch puts chiffre1g first, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul2calcul.chiffre1.Text = chiffre2d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1g    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2d    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "-"
            Else
            If operation = 3 Then
                ' Rnd is in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or 2 with equal
                ' chance. It only decides which factor is shown first, since the product is the
                ' same.
                Randomize()                                'créer un nombre aléatoire pour le signe multiplié
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul2calcul.chiffre1.Text = chiffre2d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1g    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2d   'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "x"
            Else
            If operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller number.
                If chiffre2d > chiffre1g Then
                    calcul2calcul.chiffre1.Text = chiffre2d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1g    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2d    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = ":"
                End If
                End If
                End If
                End If
            ' The second line is filled only when the right neighbour matched. chiffre3g pairs
            ' with chiffre1d under the same ordering rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre3.Text = chiffre3g    'chiffre placé
                    calcul2calcul.chiffre4.Text = chiffre1d    'chiffre dans calculateur
                    calcul2calcul.signe2.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2calcul.chiffre3.Text = chiffre3g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1d    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3g    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "-"
                Else
                ' Same coin flip as the first line, drawn again, so the two lines can show their
                ' factors in different orders.
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre3.Text = chiffre3g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1d    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3g    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "x"
                Else
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2calcul.chiffre3.Text = chiffre3g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1d    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3g    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = ":"
                    End If
                    End If
                    End If
                    End If
                End If
            ' The third line is filled only when the lower neighbour matched, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                    calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    calcul2calcul.signe3.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "-"
                Else
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                        Else
                            calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                        End If
                        calcul2calcul.signe3.Text = ":"
                    End If
                    End If
                    End If
                End If
            End If
            ' A missing neighbour row shows '/' in every box and its result box is disabled, so
            ' only found lines can be answered.
            If trd1 = 0 Then
                calcul2calcul.chiffre3.Text = "/"
                calcul2calcul.chiffre4.Text = "/"
                calcul2calcul.resultat2.Text = "/"
                calcul2calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2calcul.chiffre5.Text = "/"
                calcul2calcul.chiffre6.Text = "/"
                calcul2calcul.resultat3.Text = "/"
                calcul2calcul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, leaving the single first
            ' line to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul2calcul.total.Text = "/"
                calcul2calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1 each active operand gets a prefix label; nombrechiffre 3
            ' gives '3 x'. m1 and m2 are always set, and m3 to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calcul2calcul.m1.Text = nombrechiffre & " " & "x"
                calcul2calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul2calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul2calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
            'fin de l'ouverture du calculateur
        End If
        'validation du triangle 51 posé en droite
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The anchor now lies to the right of the piece, so its g edge is read
                            ' and only colours 3 or 4 pass.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"   'Attention couleur g 
                            couleur_triangle()
                            ' Example: a candidate at Left 100, Top 200 and a piece dropped at
                            ' Left 64, Top 204 give offsets -6 and 4. Both are in range, so the
                            ' piece snaps to Left 70, Top 200.
                            If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And triangle51_1.Left - (ctrl.Left - 30) <= 10 And triangle51_1.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre2g is later paired with chiffre1d on the first
                                    ' calculator line.
                                    chiffre2g = chiffreg
                                    triangle51_1.Top = ctrl.Top
                                    triangle51_1.Left = ctrl.Left - 30
                                    triangle51_1.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only here and is not read anywhere in this
                                    ' method.
                                    gauche = 1
                                Else
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Fin de la validation du triangle 51 posé en droite
            'validation de la droite lorsqu'un triangle 51 a été posé à droite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g on the
                                            ' second calculator line.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            ' The right snap had disabled the piece, so Enabled is
                                            ' restored before it is sent back.
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'FIN de la validation de la droite lorsqu'un triangle 51 a été posé à droite
            'validation des chiffres lorsqu'un triangle 51 est posé à droite dans l'unité du dessus
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'fin de la validation des chiffres lorsqu'un triangle 51 est posé à droite dans l'unité du dessus

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Calculator for a right placement. chiffre2g pairs with chiffre1d, chiffre3d with
        ' chiffre1g, and chiffre4h with chiffre1b, with the same sign and ordering rules as the
        ' left branch.
        If trg2 = 1 Then
            Dim calcul2calcul As New calculseul            'ouvrir le calculateur
            calcul2calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            If operation = 1 Then
                calcul2calcul.chiffre1.Text = chiffre2g    'chiffre placé
                calcul2calcul.chiffre2.Text = chiffre1d    'chiffre dans calculateur
                calcul2calcul.signe1.Text = "+"
            Else
            If operation = 2 Then
                ' Larger first: chiffre2g 2 against chiffre1d 5 fails the test, so the line reads
                ' '5 - 2'.
                If chiffre2g > chiffre1d Then
                    calcul2calcul.chiffre1.Text = chiffre2g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1d    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2g    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "-"
            Else
            If operation = 3 Then
                Randomize()                                'créer un nombre aléatoire pour le signe multiplié
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul2calcul.chiffre1.Text = chiffre2g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1d    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2g    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "x"
            Else
            If operation = 4 Then
                If chiffre2g > chiffre1d Then
                    calcul2calcul.chiffre1.Text = chiffre2g    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1d    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1d    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2g    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = ":"
                End If
                End If
                End If
                End If
            ' Second line only when the neighbour 30 px to the left matched through trd2.
            If trd2 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                    calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    calcul2calcul.signe2.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "-"
                Else
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "x"
                Else
                If operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = ":"
                    End If
                    End If
                    End If
                    End If
                End If
            ' Third line only when the piece 53 px lower matched through trh2.
            If trh2 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                    calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    calcul2calcul.signe3.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "-"
                Else
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                        Else
                            calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                        End If
                        calcul2calcul.signe3.Text = ":"
                    End If
                    End If
                    End If
                End If
            End If
            ' Missing rows are blanked with '/' and their results disabled, exactly as in the left
            ' branch.
            If trd2 = 0 Then
                calcul2calcul.chiffre3.Text = "/"
                calcul2calcul.chiffre4.Text = "/"
                calcul2calcul.resultat2.Text = "/"
                calcul2calcul.resultat2.Enabled = False
            End If
            If trh2 = 0 Then
                calcul2calcul.chiffre5.Text = "/"
                calcul2calcul.chiffre6.Text = "/"
                calcul2calcul.resultat3.Text = "/"
                calcul2calcul.resultat3.Enabled = False
            End If
            If trd2 = 0 And trh2 = 0 Then
                calcul2calcul.total.Text = "/"
                calcul2calcul.total.Enabled = False
            End If
            ' Prefix labels are set as in the left branch, keyed on trd2 and trh2 for the optional
            ' rows.
            If chiffremultiple = 1 Then
                calcul2calcul.m1.Text = nombrechiffre & " " & "x"
                calcul2calcul.m2.Text = nombrechiffre & " " & "x"
                If trd2 = 1 Then
                    calcul2calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh2 = 1 Then
                    calcul2calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        'Fin de validation du triangle 51 si il est posé à droite'
        'validation du triangle 51 posé en haut si zones trg1, trg2 = 0
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"   '<<<<<<<<<<<<<attention h
                            couleur_triangle()
                            ' Example: a candidate at Top 300, Left 120 and a piece at Top 250,
                            ' Left 125 give 250 - 300 + 53 = 3 and 5. Both are within 10, so the
                            ' piece snaps to Top 247, Left 120.
                            If triangle51_1.Top - ctrl.Top + 53 <= 10 And triangle51_1.Top - ctrl.Top + 53 >= -10 And triangle51_1.Left - ctrl.Left <= 10 And triangle51_1.Left - ctrl.Left >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()
                                    ' chiffre2h is later paired with chiffre1b on the first
                                    ' calculator line.
                                    chiffre2h = chiffreh
                                    triangle51_1.Top = ctrl.Top - 53
                                    triangle51_1.Left = ctrl.Left
                                    triangle51_1.Enabled = False
                                    trg3 = 1     'on crée une variable de contrôle
                                Else
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Fin de la validation du triangle 51 posé en haut
            'validation de la droite lorsqu'un triangle 51 a été posé en haut si zones trg1, trg2 = 0
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'FIN validation de la droite lorsqu'un triangle 51 a été posé en haut
            'validation des chiffres lorsque le triangle a été posé en haut'
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_1.Left + 30 = ctrl3.Left And triangle51_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            ' The top snap had disabled the piece, so Enabled is
                                            ' restored before the piece is sent back.
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'FIN validation des chiffres lorsque le triangle a été posé en haut'
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'Fin de la validation du triangle 51 posé en haut
        If trg3 = 1 Then
            Dim calcul2calcul As New calculseul            'ouvrir le calculateur
            calcul2calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            If operation = 1 Then
                calcul2calcul.chiffre1.Text = chiffre2h    'chiffre placé
                calcul2calcul.chiffre2.Text = chiffre1b    'chiffre dans calculateur
                calcul2calcul.signe1.Text = "+"
            Else
            If operation = 2 Then
                If chiffre2h > chiffre1b Then
                    calcul2calcul.chiffre1.Text = chiffre2h    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1b    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1b    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2h    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "-"
            Else
            If operation = 3 Then
                Randomize()                                'créer un nombre aléatoire pour le signe multiplié
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul2calcul.chiffre1.Text = chiffre2h    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1b    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1b    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2h    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = "x"
            Else
            If operation = 4 Then
                If chiffre2h > chiffre1b Then
                    calcul2calcul.chiffre1.Text = chiffre2h    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre1b    'chiffre dans calculateur
                Else
                    calcul2calcul.chiffre1.Text = chiffre1b    'chiffre placé
                    calcul2calcul.chiffre2.Text = chiffre2h    'chiffre dans calculateur
                End If
                calcul2calcul.signe1.Text = ":"
                End If
                End If
                End If
                End If
            ' Second line only when trd3 was set by either neighbour check.
            If trd3 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                    calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    calcul2calcul.signe2.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "-"
                Else
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = "x"
                Else
                If operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        calcul2calcul.chiffre3.Text = chiffre3d    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre1g    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre3.Text = chiffre1g    'chiffre placé
                        calcul2calcul.chiffre4.Text = chiffre3d    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe2.Text = ":"
                    End If
                    End If
                    End If
                    End If
                End If
            ' trh3 is only ever cleared in this method, so in this branch the third row always
            ' falls to the '/' case below.
            If trh3 = 1 Then
                If operation = 1 Then
                    calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                    calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    calcul2calcul.signe3.Text = "+"
                Else
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "-"
                Else
                If operation = 3 Then                    'créer un nombre aléatoire pour le signe multiplié
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                    Else
                        calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                        calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                    End If
                    calcul2calcul.signe3.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2calcul.chiffre5.Text = chiffre4h    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre1b    'chiffre dans calculateur
                        Else
                            calcul2calcul.chiffre5.Text = chiffre1b    'chiffre placé
                            calcul2calcul.chiffre6.Text = chiffre4h    'chiffre dans calculateur
                        End If
                        calcul2calcul.signe3.Text = ":"
                    End If
                    End If
                    End If
                End If
            End If
            ' Missing rows are blanked with '/' and their results disabled, as in the other two
            ' branches.
            If trd3 = 0 Then
                calcul2calcul.chiffre3.Text = "/"
                calcul2calcul.chiffre4.Text = "/"
                calcul2calcul.resultat2.Text = "/"
                calcul2calcul.resultat2.Enabled = False
            End If
            If trh3 = 0 Then
                calcul2calcul.chiffre5.Text = "/"
                calcul2calcul.chiffre6.Text = "/"
                calcul2calcul.resultat3.Text = "/"
                calcul2calcul.resultat3.Enabled = False
            End If
            If trd3 = 0 And trh3 = 0 Then
                calcul2calcul.total.Text = "/"
                calcul2calcul.total.Enabled = False
            End If
            ' Prefix labels are set as in the other branches, keyed on trd3 and trh3 for the
            ' optional rows.
            If chiffremultiple = 1 Then
                calcul2calcul.m1.Text = nombrechiffre & " " & "x"
                calcul2calcul.m2.Text = nombrechiffre & " " & "x"
                If trd3 = 1 Then
                    calcul2calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh3 = 1 Then
                    calcul2calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul2calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        'Ajoute un au compteur si triangle51 bien posé
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            ' compteurtriangle is not declared in this method and keeps its value across drops;
            ' its new value is written into compteur as text.
            compteur.Text = compteurtriangle
        End If

        ' Nothing snapped, so the piece returns to triangle51_2's position. It stays enabled,
        ' because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_1.Top = triangle51_2.Top
            triangle51_1.Left = triangle51_2.Left
        End If
    End Sub
End Class
