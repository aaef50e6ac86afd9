' Decides, when a mouse button is released over the draggable piece triangle26_1, whether the drop
' joins it to a piece already laid on Panel1, and if it does, sets up an arithmetic exercise. A
' right-button release swaps it for triangle26_2. Any other release tries up to three placements
' in turn: to the right of a placed piece, to its left, or above it. It snaps to a candidate
' within 10 pixels whose touching edge has a fitting colour code, then looks for more touching
' pieces at exact offsets. It refuses the spot if another placed piece sits exactly there, and
' otherwise opens a new calculseul form filled with one to three pairs of edge digits. Before
' calling couleur_triangle the code sets couleur1 and afterwards reads couleur; before calling
' chiffrage it sets chiffre and afterwards reads chiffred, chiffreg or chiffreh. A failed
' placement moves triangle26_1 back onto triangle26_2's position.
Imports System.Math
Imports Microsoft.VisualBasic
Imports System


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles every button release over triangle26_1. The loop indexes, control variables, flags
    ''' and digit values it uses (a, b, ctrl, trg1, chiffre2d and so on) are not declared inside
    ''' this method. The numerous Exit Sub statements are the only early exits, and each of them
    ''' skips both the exercise form and the counter at the end.
    ''' </summary>
    Private Sub triangle26_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_1.MouseUpEvent

        ' A right-button release hides this triangle and brings triangle26_2 to the front in its
        ' place. The checks below do not run.
        If e.button = 2 Then
            triangle26_1.Visible = False
            triangle26_2.Visible = True
            triangle26_2.BringToFront()
            Exit Sub
        End If
        ' Only button value 2 leaves early. Any other value runs the checks below, and only value
        ' 1 clears the _mouseDown field.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'le compteur est automatiquement returné a 0 à chaque relachée du bouton gauche de la souris, puisque dans cette procédure chaque triangle est vérifié à chaque déplacement

        'contrôle autour d'un triangle avec déclenchement de la couleur du triangle modèle.

        trg1 = 0
        ' Together with trg1, these are nine flags. The digit 1, 2 or 3 names the placement tried:
        ' a placed piece on the left, a placed piece on the right, or a placed piece below. trg
        ' marks the snap itself, and trd and trh mark a second and a third touching neighbour. All
        ' start at 0 so that the tests further down reflect only this release.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed digits on triangle26_1's own three edges. Each pairs with the digit of
        ' the neighbour edge it touches: 8 (g) with a neighbour's d side, 5 (d) with a neighbour's
        ' g side, and 4 (b) with a neighbour's h side.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 4

        'quand c'est à droite


        For a = 1 To 61 Step +1
            ' Only even suffixes 2, 4 and 6 are tried, so names run from triangle1_2 to
            ' triangle61_6, 183 names in all. For each name, every control of Panel1 is compared,
            ' and a name with no matching control simply finds nothing.
            For b = 2 To 6 Step +2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is the same placed marker this
                        ' handler puts on triangle26_1 after a snap. It must also lie above socle1
                        ' by more than one triangle height: with socle1.Top at 500 and
                        ' triangle1_1.Height at 53, only Top values below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from the ninth character drops the word triangle, so
                            ' triangle12_4 gives 12_4 and couleur1 becomes coul12_4d. The length
                            ' 12 is only an upper bound. The letter d is used here, where the
                            ' candidate lies to the left of the drop spot.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call, and couleur is tested right
                            ' after it returns.
                            couleur_triangle()

                            ' This is a snap window of plus or minus 10 pixels around the spot 30
                            ' pixels right of the candidate at the same height. Example: with the
                            ' candidate at Left 100, Top 200 and the drop at Left 135, Top 195,
                            ' the differences are 5 and -5. That matches, and triangle26_1 moves
                            ' to Left 130, Top 200.
                            If (triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10) And (triangle26_1.Left - (ctrl.Left + 30) <= 10 And triangle26_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On a d side the codes 2 and 4 are accepted. The g tests accept 3
                                ' and 4 and the h tests accept 1 and 4, so code 4 fits every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same edge as couleur1. The chiffred value
                                    ' read after chiffrage returns becomes chiffre2d, the digit
                                    ' shown first in row 1 of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters because the neighbour and overlap
                                    ' checks after this compare Top and Left by strict equality,
                                    ' not by a window.
                                    triangle26_1.Top = ctrl.Top
                                    triangle26_1.Left = ctrl.Left + 30
                                    ' Disabling gives triangle26_1 the same marker the scans
                                    ' demand of other pieces. The loops keep running after a
                                    ' match, so a later candidate that also matches can move the
                                    ' piece again and replace chiffre2d.
                                    triangle26_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends triangle26_1 back onto triangle26_2's
                                    ' position and ends the handler at once, so no form opens and
                                    ' the counter is not raised.
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'chiffre2 en local à droite
        If trg1 = 1 Then
            ' This runs only after a snap. It looks for a second placed piece exactly 30 pixels
            ' right of the snapped triangle at the same Top. Unlike the first search, it has no
            ' socle1 limit and no 10-pixel tolerance.
            For c = 1 To 61 Step +1
                For d = 2 To 6 Step +2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The letter g is used for this neighbour, which lies to the
                                ' right. This mirrors the d used for the candidate on the left.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality holds only for pieces that were themselves
                                ' snapped to the same grid. For example, a piece at Left 131
                                ' beside a snapped triangle at Left 100 is not found.
                                If (triangle26_1.Left + 30) = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d (5) in row 2 of the
                                        ' form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash on this side undoes the snap.
                                        ' triangle26_1 goes home and is enabled again because the
                                        ' snap disabled it, and the handler ends before any form
                                        ' or counter update.
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If

        'chiffre3 en local à droite
        If trg1 = 1 Then
            ' This checks for a third neighbour: a placed piece whose Top is exactly 53 pixels
            ' greater, directly below, at the same Left. Its h code is tested and its digit pairs
            ' with chiffre1b (4).
            For f = 1 To 61 Step +1
                For g = 2 To 6 Step +2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, a snapped triangle at Top 200, Left 130 finds a
                                ' piece at Top 253, Left 130, but not one at Top 254.
                                If (triangle26_1.Top + 53) = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'suppression retour triangle26
        For h = 1 To 61 Step +1
            ' This overlap check runs on the odd suffixes 1, 3 and 5, from triangle1_1 to
            ' triangle61_5. It runs whether or not a snap happened, and the name test keeps
            ' triangle26_1 from matching itself.
            For i = 1 To 5 Step +2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' An exact overlap with another placed piece cancels the drop.
                            ' triangle26_1 goes back to triangle26_2's position and is enabled,
                            ' and the handler ends, so no exercise opens and the counter does not
                            ' change.
                            If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then

                                triangle26_1.Enabled = True
                                triangle26_1.Top = triangle26_2.Top
                                triangle26_1.Left = triangle26_2.Left
                                triangle26_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' lancement calcul à droite triangle26
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each drop that gets this far, and its
            ' fields are filled after Show. Row 1 pairs the left candidate's digit chiffre2d with
            ' chiffre1g.
            Dim numero As New calculseul
            numero.Show()
            ' operation picks the sign text: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any
            ' other value sets none of row 1's operand or sign fields.
            If operation = 1 Then
                numero.chiffre1.Text = chiffre2d
                numero.chiffre2.Text = chiffre1g
                numero.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and :, the larger value goes first. Example: chiffre2d 3 and chiffre1g 8
                ' fail the test, so 8 is shown before 3. Equal values also take the else branch.
                If chiffre2d > chiffre1g Then
                    numero.chiffre1.Text = chiffre2d
                    numero.chiffre2.Text = chiffre1g
                Else
                    numero.chiffre1.Text = chiffre1g
                    numero.chiffre2.Text = chiffre2d
                End If
                numero.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to, but not including, 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int yields 1 or 2. Example: Rnd 0.7 gives 2.4, then 2, which shows
                ' chiffre1g first. The order of the factors is thus a coin toss.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    numero.chiffre1.Text = chiffre2d
                    numero.chiffre2.Text = chiffre1g
                Else
                    numero.chiffre1.Text = chiffre1g
                    numero.chiffre2.Text = chiffre2d
                End If
                numero.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    numero.chiffre1.Text = chiffre2d
                    numero.chiffre2.Text = chiffre1g
                Else
                    numero.chiffre1.Text = chiffre1g
                    numero.chiffre2.Text = chiffre2d
                End If
                numero.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a neighbour to the right was found. It uses the same
            ' operation rules and pairs chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    numero.chiffre3.Text = chiffre3g
                    numero.chiffre4.Text = chiffre1d
                    numero.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        numero.chiffre3.Text = chiffre3g
                        numero.chiffre4.Text = chiffre1d
                    Else
                        numero.chiffre3.Text = chiffre1d
                        numero.chiffre4.Text = chiffre3g
                    End If
                    numero.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        numero.chiffre3.Text = chiffre3g
                        numero.chiffre4.Text = chiffre1d
                    Else
                        numero.chiffre3.Text = chiffre1d
                        numero.chiffre4.Text = chiffre3g
                    End If
                    numero.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        numero.chiffre3.Text = chiffre3g
                        numero.chiffre4.Text = chiffre1d
                    Else
                        numero.chiffre3.Text = chiffre1d
                        numero.chiffre4.Text = chiffre3g
                    End If
                    numero.signe2.Text = ":"
                End If
            End If


            ' Row 3, for the neighbour below, pairs chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    numero.chiffre5.Text = chiffre4h
                    numero.chiffre6.Text = chiffre1b
                    numero.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        numero.chiffre5.Text = chiffre4h
                        numero.chiffre6.Text = chiffre1b
                    Else
                        numero.chiffre5.Text = chiffre1b
                        numero.chiffre6.Text = chiffre4h
                    End If
                    numero.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        numero.chiffre5.Text = chiffre4h
                        numero.chiffre6.Text = chiffre1b
                    Else
                        numero.chiffre5.Text = chiffre1b
                        numero.chiffre6.Text = chiffre4h
                    End If
                    numero.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        numero.chiffre5.Text = chiffre4h
                        numero.chiffre6.Text = chiffre1b
                    Else
                        numero.chiffre5.Text = chiffre1b
                        numero.chiffre6.Text = chiffre4h
                    End If
                    numero.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / in its two operands and its result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                numero.chiffre3.Text = "/"
                numero.chiffre4.Text = "/"
                numero.resultat2.Text = "/"
                numero.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                numero.chiffre5.Text = "/"
                numero.chiffre6.Text = "/"
                numero.resultat3.Text = "/"
                numero.resultat3.Enabled = False
            End If
            ' When neither extra neighbour exists, the total box is also marked / and disabled, so
            ' row 1's result box is the only one left enabled.
            If trd1 = 0 And trh1 = 0 Then
                numero.total.Text = "/"
                numero.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled operand read nombrechiffre
            ' followed by x. Rows 2 and 3 get theirs only if their neighbour was found.
            If chiffremultiple = 1 Then
                numero.m1.Text = nombrechiffre & " x"
                numero.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    numero.m3.Text = nombrechiffre & " x"
                    numero.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    numero.m5.Text = nombrechiffre & " x"
                    numero.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'suppression du retour sans contrôle à gauche 

        If trg1 = 0 Then

            'quand c'est à gauche

            For a = 1 To 61 Step +1
                ' The left placement is tried only when the right placement did not snap.
                ' triangle26_1 may sit 30 pixels left of a placed piece whose g side carries code
                ' 3 or 4.
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel window, centred on ctrl.Left - 30.
                                ' Example: with the candidate at Left 100, Top 200 and the drop at
                                ' Left 64, Top 204, the differences are -6 and 4, so triangle26_1
                                ' snaps to Left 70, Top 200.
                                If (triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10) And (triangle26_1.Left - (ctrl.Left - 30) <= 10 And triangle26_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the candidate's g digit and becomes row
                                        ' 1's operand, paired with chiffre1d (5).
                                        chiffre2g = chiffreg
                                        triangle26_1.Top = ctrl.Top
                                        triangle26_1.Left = ctrl.Left - 30
                                        triangle26_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'chiffre 2 à gauche en local à droite
            If trg2 = 1 Then
                ' This looks for a second neighbour on the far side, exactly 30 pixels left of the
                ' snapped position, read on its d side. Its digit chiffre3d pairs with chiffre1g
                ' (8).
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is strict equality again. A snapped triangle at Left 70
                                    ' finds a piece at Left 40 on the same Top, and nothing else.
                                    If (triangle26_1.Left - 30) = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            'chiffre3 en local à gauche
            If trg2 = 1 Then
                ' The neighbour directly below, exactly 53 pixels lower at the same Left, is
                ' handled as in the right placement and also stored in chiffre4h.
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle26_1.Top + 53) = ctrl3.Top And triangle26_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'suppression retour triangle26

            For h = 1 To 61 Step +1
                ' This is the same exact-overlap check on odd suffixes, now for the left
                ' placement. It also runs when this block did not snap.
                For i = 1 To 5 Step +2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then

                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' lancement calcul à gauche
            If trg2 = 1 Then
                ' This is the exercise for the left placement. Row 1 pairs chiffre2g with
                ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with
                ' chiffre1b, all under the same operation rules.
                Dim numero As New calculseul
                numero.Show()
                If operation = 1 Then
                    numero.chiffre1.Text = chiffre2g
                    numero.chiffre2.Text = chiffre1d
                    numero.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value comes first again. With chiffre2g 9 and chiffre1d 5 the
                    ' form shows 9, then 5; with 2 and 5 it shows 5, then 2.
                    If chiffre2g > chiffre1d Then
                        numero.chiffre1.Text = chiffre2g
                        numero.chiffre2.Text = chiffre1d
                    Else
                        numero.chiffre1.Text = chiffre1d
                        numero.chiffre2.Text = chiffre2g
                    End If
                    numero.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same coin toss, so either chiffre2g or chiffre1d may appear
                    ' first in a product.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        numero.chiffre1.Text = chiffre2g
                        numero.chiffre2.Text = chiffre1d
                    Else
                        numero.chiffre1.Text = chiffre1d
                        numero.chiffre2.Text = chiffre2g
                    End If
                    numero.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        numero.chiffre1.Text = chiffre2g
                        numero.chiffre2.Text = chiffre1d
                    Else
                        numero.chiffre1.Text = chiffre1d
                        numero.chiffre2.Text = chiffre2g
                    End If
                    numero.signe1.Text = ":"
                End If

                ' Row 2 is filled only when trd2 records a neighbour on the left side of the
                ' snapped position.
                If trd2 = 1 Then
                    If operation = 1 Then
                        numero.chiffre3.Text = chiffre3d
                        numero.chiffre4.Text = chiffre1g
                        numero.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        numero.chiffre5.Text = chiffre4h
                        numero.chiffre6.Text = chiffre1b
                        numero.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = ":"
                    End If
                End If

                ' A neighbour that was not found blanks its row with / and disables its result
                ' box. With both missing, the total is disabled too.
                If trd2 = 0 Then
                    numero.chiffre3.Text = "/"
                    numero.chiffre4.Text = "/"
                    numero.resultat2.Text = "/"
                    numero.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    numero.chiffre5.Text = "/"
                    numero.chiffre6.Text = "/"
                    numero.resultat3.Text = "/"
                    numero.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    numero.total.Text = "/"
                    numero.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the right placement: rows 2 and 3 get
                ' theirs only when their neighbour exists.
                If chiffremultiple = 1 Then
                    numero.m1.Text = nombrechiffre & " x"
                    numero.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        numero.m3.Text = nombrechiffre & " x"
                        numero.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        numero.m5.Text = nombrechiffre & " x"
                        numero.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        'retour triangle sans contrôle

        If trg1 = 0 And trg2 = 0 Then

            'quand c'est en bas sur la dernière ligne
            For a = 1 To 61 Step +1
                ' The above placement is tried only when neither side placement snapped.
                ' triangle26_1 may sit 53 pixels above a placed piece whose h side carries code 1
                ' or 4.
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' This is the window test for the spot 53 pixels above the
                                ' candidate. Example: with the candidate at Top 300, Left 120 and
                                ' the drop at Top 250, Left 125, the values are 250 - 300 + 53 = 3
                                ' and 5, both within 10, so triangle26_1 moves to Top 247, Left
                                ' 120.
                                If (triangle26_1.Top - ctrl.Top + 53 <= 10 And triangle26_1.Top - ctrl.Top + 53 >= -10) And (triangle26_1.Left - ctrl.Left <= 10 And triangle26_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The candidate's digit becomes chiffre2h, paired with
                                        ' chiffre1b (4) in row 1.
                                        chiffre2h = chiffreh
                                        triangle26_1.Top = ctrl.Top - 53
                                        triangle26_1.Left = ctrl.Left
                                        triangle26_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' As in the other first searches, a wrong code sends the
                                        ' piece back and stops at once, before any form opens.
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'chiffre2 à gauche
            If trg3 = 1 Then
                ' This checks for a neighbour exactly 30 pixels to the left at the snapped height,
                ' read on its d side into chiffre3d, which row 2 pairs with chiffre1g.
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle26_1.Left - 30) = ctrl2.Left And triangle26_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            'chiffre3 à droite
            If trg3 = 1 Then
                ' This checks for a neighbour exactly 30 pixels to the right at the same height,
                ' tested on its g side for codes 3 or 4. A clash sends triangle26_1 home and
                ' re-enables it, like the other neighbour checks.
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle26_1.Left + 30) = ctrl3.Left And triangle26_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'suppression retour triangle26

            For h = 1 To 61 Step +1
                ' This is the exact-overlap check on odd suffixes for the above placement. It runs
                ' even when the window test found nothing.
                For i = 1 To 5 Step +2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And ctrl4.Name <> "triangle26_1" Then

                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' lancement calcul en bas
            If trg3 = 1 Then
                ' This is the exercise for the above placement. Row 1 pairs chiffre2h with
                ' chiffre1b, row 2 pairs chiffre3d with chiffre1g when trd3 is 1, and row 3 is
                ' filled when trh3 is 1.
                Dim numero As New calculseul
                numero.Show()
                If operation = 1 Then
                    numero.chiffre1.Text = chiffre2h
                    numero.chiffre2.Text = chiffre1b
                    numero.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h 2 and chiffre1b 4 put 4 first, so a subtraction reads
                    ' 4 - 2.
                    If chiffre2h > chiffre1b Then
                        numero.chiffre1.Text = chiffre2h
                        numero.chiffre2.Text = chiffre1b
                    Else
                        numero.chiffre1.Text = chiffre1b
                        numero.chiffre2.Text = chiffre2h
                    End If
                    numero.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        numero.chiffre1.Text = chiffre2h
                        numero.chiffre2.Text = chiffre1b
                    Else
                        numero.chiffre1.Text = chiffre1b
                        numero.chiffre2.Text = chiffre2h
                    End If
                    numero.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        numero.chiffre1.Text = chiffre2h
                        numero.chiffre2.Text = chiffre1b
                    Else
                        numero.chiffre1.Text = chiffre1b
                        numero.chiffre2.Text = chiffre2h
                    End If
                    numero.signe1.Text = ":"
                End If

                ' Row 2 uses the same larger-first and coin-toss rules as the other placements.
                If trd3 = 1 Then
                    If operation = 1 Then
                        numero.chiffre3.Text = chiffre3d
                        numero.chiffre4.Text = chiffre1g
                        numero.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            numero.chiffre3.Text = chiffre3d
                            numero.chiffre4.Text = chiffre1g
                        Else
                            numero.chiffre3.Text = chiffre1g
                            numero.chiffre4.Text = chiffre3d
                        End If
                        numero.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then

                    If operation = 1 Then
                        numero.chiffre5.Text = chiffre4h
                        numero.chiffre6.Text = chiffre1b
                        numero.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            numero.chiffre5.Text = chiffre4h
                            numero.chiffre6.Text = chiffre1b
                        Else
                            numero.chiffre5.Text = chiffre1b
                            numero.chiffre6.Text = chiffre4h
                        End If
                        numero.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked with / and their result boxes are disabled, exactly as
                ' in the two side placements.
                If trd3 = 0 Then
                    numero.chiffre3.Text = "/"
                    numero.chiffre4.Text = "/"
                    numero.resultat2.Text = "/"
                    numero.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    numero.chiffre5.Text = "/"
                    numero.chiffre6.Text = "/"
                    numero.resultat3.Text = "/"
                    numero.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    numero.total.Text = "/"
                    numero.total.Enabled = False
                End If

                ' The m labels follow the presence of rows 2 and 3, as in the side placements.
                If chiffremultiple = 1 Then
                    numero.m1.Text = nombrechiffre & " x"
                    numero.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        numero.m3.Text = nombrechiffre & " x"
                        numero.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        numero.m5.Text = nombrechiffre & " x"
                        numero.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Any of the three snaps counts as one placed piece: compteurtriangle grows by one and
        ' compteur shows it. Rejected drops leave earlier through Exit Sub, so they never reach
        ' this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No placement snapped, so triangle26_1 returns to triangle26_2's position. On this path
        ' it was not disabled by this handler.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_1.Top = triangle26_2.Top
            triangle26_1.Left = triangle26_2.Left
        End If

    End Sub

End Class
