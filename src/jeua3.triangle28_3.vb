' Handles releasing the draggable tile triangle28_3 on Panel1 and either snaps it beside or above
' a tile already placed, or sends it back to where triangle28_2 sits. Three placement passes run
' in a fixed order, and each later pass runs only when the earlier ones found no anchor, so at
' most one pass can snap the tile. After a snap, the code looks for matching neighbours, rejects a
' spot already taken by an odd-numbered tile, then opens a new calculseul form. That form is
' filled with operand pairs built from this tile's fixed values and the values read from its
' neighbours. Shared form fields carry the state between the steps: the trg/trd/trh flags,
' couleur1/couleur, chiffre and the chiffre* values, operation, chiffremultiple and the counter.
Imports System.Data.OleDb
Imports System.Math
Imports System.Media.SoundPlayer
Imports AxTransPicture

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The placement passes below run for e.button 1 and for any other button value except 2. Every
    ''' early Exit Sub skips the calculseul form and the counter update at the end, so a rejected
    ''' drop leaves no trace except the tile's new position.
    ''' </summary>
    Private Sub triangle28_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_3.MouseUpEvent

        ' Button 2 swaps this tile for triangle28_4 and brings that one to the front. The placement
        ' checks below do not run for triangle28_3 after a right release.
        If e.button = 2 Then
            triangle28_3.Visible = False
            triangle28_4.Visible = True
            triangle28_4.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown; other buttons that reach this point keep its current
        ' value but still run the placement checks.
        If e.button = 1 Then
            _mouseDown = False

        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own fixed operands (8, 7 and 1). Each one is paired with the value
        ' read from the touching side of a neighbour when the calculseul rows are filled.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1b = 1

        ' The search builds names triangle1_2 through triangle61_6 using only even second indexes,
        ' e.g. a=28, b=4 gives "triangle28_4". Because triangle28_3 has an odd index, it can never
        ' be its own anchor here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each generated name causes a full scan of Panel1.Controls, so a name with no
                ' matching control is simply skipped.
                For Each ctrl In Panel1.Controls 'on regarde si le triangle le plus haut et le plus à droite que l'on déplace passe sur un autre 
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what this handler sets on a tile once it is snapped,
                        ' so only tiles already placed can serve as anchors. The tile must also
                        ' lie higher than socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the "triangle" prefix and keeps the rest,
                            ' e.g. "triangle28_4" becomes "28_4", so couleur1 becomes "coul28_4d".
                            ' The length of 12 is larger than any remaining suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be assigned before this call, because the code reads
                            ' couleur immediately afterwards to accept or reject the anchor.
                            couleur_triangle()
                            ' This is a 10-pixel tolerance around the spot 30 px to the right of
                            ' the anchor. Example: an anchor at Top 200, Left 100 with the tile at
                            ' Top 205, Left 126 gives differences of 5 and -4, both inside ±10, so
                            ' the tile snaps.
                            If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left + 30) <= 10 And triangle28_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' An anchor whose colour code is anything other than 1 or 4 sends
                                ' the tile back at once, even if a later anchor would have fit.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre must be set before chiffrage is called, and its
                                    ' result is read back from chiffred. The value is kept as the
                                    ' first operand of row one.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The tile snaps to the exact anchor offset because the
                                    ' neighbour and overlap checks below compare positions with
                                    ' strict equality. Any later anchor in the loop is then tested
                                    ' against this snapped position.
                                    triangle28_3.Top = ctrl.Top
                                    triangle28_3.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed, which lets other
                                    ' tiles anchor on it later. This is also why the overlap scan
                                    ' below has to exclude its own name.
                                    triangle28_3.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A colour mismatch moves the tile onto triangle28_2's
                                    ' position and leaves without opening a form or counting the
                                    ' drop.
                                    triangle28_3.Top = triangle28_2.Top
                                    triangle28_3.Left = triangle28_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' The right-hand neighbour must sit exactly 30 px further right at the same Top. Its "g"
        ' colour entry is the one tested.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle28_3.Left + 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 accept the neighbour. Any other code undoes
                                    ' the snap, and since the tile was disabled by the snap, the
                                    ' revert re-enables it.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the first operand of row two, which is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' Enabled is restored here because the snap above set it
                                        ' to False. Otherwise the tile would stay marked as placed
                                        ' while sitting back on triangle28_2's position.
                                        triangle28_3.Top = triangle28_2.Top
                                        triangle28_3.Left = triangle28_2.Left
                                        triangle28_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If
        'TRIANGLE DU HAUT

        If trg1 = 1 Then

            ' The lower neighbour must sit exactly 53 px below with the same Left. Its "h" entry
            ' is tested against colour codes 3 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: if the tile snapped to Top 200, Left 130, only a placed
                                ' tile at Top 253, Left 130 qualifies.
                                If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h feeds row three, paired with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle28_3.Top = triangle28_2.Top
                                        triangle28_3.Left = triangle28_2.Left
                                        triangle28_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If


        ' This scan covers the odd-indexed names triangle1_1 through triangle61_5. A placed tile
        ' at exactly the same Top and Left means the spot is already taken, so the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle28_3 is itself odd-indexed
                            ' and has just been disabled. Without it, the tile would always
                            ' collide with itself and every snap would be reverted.
                            If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                triangle28_3.Enabled = True
                                triangle28_3.Top = triangle28_2.Top
                                triangle28_3.Left = triangle28_2.Left
                                triangle28_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only when pass one snapped. Row one is always filled, and rows two and
        ' three are filled only for neighbours that matched.
        If trg1 = 1 Then

            ' A new calculseul instance is created on every successful drop. Show is non-modal, so
            ' the field values are written into the form after it is already on screen.
            Dim calculseul1 As calculseul = New calculseul()

            calculseul1.Show()

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' For any other value, row one keeps whatever the form starts with.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g

                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value comes first, so the difference is never
                ' negative. Example: chiffre2d = 3 against chiffre1g = 8 shows 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0,1), so Int(2*Rnd()+1) is always 1 or 2. Example: Rnd =
                ' 0.7 gives Int(2.4) = 2, which swaps the two factors.
                Randomize()
                mul = Int((2 * 1) * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value is also placed first. Example: chiffre2d = 9 with
                ' chiffre1g = 8 shows 9 : 8.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's chiffre3g with this tile's chiffre1d, using the
            ' same ordering rules as row one.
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
                    mul = Int((2 * 1) * Rnd() + 1)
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

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again with
            ' larger-first ordering for "-" and ":".
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else

                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = ":"
                End If

            End If


            ' A row with no matching neighbour is filled with "/" and its result box is disabled,
            ' so it cannot be answered.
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

            ' When both optional rows are missing, only row one is left, so the total box is also
            ' filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets the prefix nombrechiffre & " x",
            ' e.g. nombrechiffre 3 gives "3 x". Rows showing "/" keep their text unchanged.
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

        'DEUXIEME

        If trg1 = 0 Then ' lorsque le premier triangle du haut à droite ne s'imbrique sur aucun triangle, le trigle n est pas remis à sa place
            ' Pass two runs only when pass one found no anchor. This time the tile snaps 30 px to
            ' the left of an anchor and tests the anchor's "g" entry.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: an anchor at Left 100 targets Left 70. A tile at Left
                                ' 78 gives 78 - 70 = 8, which is inside ±10, so it snaps.
                                If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left - 30) <= 10 And triangle28_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()


                                        ' chiffre2g is the first operand of row one in this pass,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle28_3.Top = ctrl.Top
                                        triangle28_3.Left = ctrl.Left - 30

                                        triangle28_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pass, and nothing in this
                                        ' handler reads it.
                                        gauche = 1

                                    Else

                                        triangle28_3.Top = triangle28_2.Top
                                        triangle28_3.Left = triangle28_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' The other neighbour must sit exactly 30 px to the left, and its "d" entry is tested
            ' for codes 1 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d becomes row two's operand, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle28_3.Top = triangle28_2.Top
                                            triangle28_3.Left = triangle28_2.Left
                                            triangle28_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If
            'TRIANGLE DU HAUT

            If trg2 = 1 Then

                ' The lower-neighbour test is the same as in pass one: exactly 53 px below, same
                ' Left, with an "h" entry coded 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle28_3.Top = triangle28_2.Top
                                            triangle28_3.Left = triangle28_2.Left
                                            triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If


            ' The same occupied-spot check runs after this pass's snap. It must come before the
            ' form opens so a rejected spot never produces a calculseul.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                    triangle28_3.Enabled = True
                                    triangle28_3.Top = triangle28_2.Top
                                    triangle28_3.Left = triangle28_2.Left
                                    triangle28_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for pass two mirrors the one for pass one, but the operands are swapped:
            ' chiffre2g pairs with chiffre1d, and chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then


                Dim calculseul2 As calculseul = New calculseul()

                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d

                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again. Example: chiffre2g = 9 against chiffre1d = 7 shows 9 -
                    ' 7.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If


                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Randomize reseeds the generator before each draw, and mul is again 1 or 2,
                    ' choosing the order of the factors.
                    Randomize()
                    mul = Int((2 * 1) * Rnd() + 1)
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


                ' Row two uses chiffre3d against chiffre1g, because the neighbour found in this
                ' pass lies on the left.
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
                        mul = Int((2 * 1) * Rnd() + 1)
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


                ' Row three is identical to pass one: chiffre4h against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else

                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and disabled in the same way as in pass one.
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

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The "x" prefixes are applied only to rows that were actually filled, as in pass
                ' one.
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


        'TROISIEME
        If trg1 = 0 And trg2 = 0 Then ' lorsque le premier triangle du haut à droite ne s'imbrique sur aucun triangle, le trigle n est pas remis à sa place

            ' Pass three runs only when neither horizontal pass snapped. It places the tile 53 px
            ' above an anchor and tests the anchor's "h" entry for codes 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: an anchor at Top 300, Left 100 targets Top 247. A tile
                                ' at Top 250, Left 95 gives 250 - 300 + 53 = 3 and -5, both within
                                ' ±10.
                                If triangle28_3.Top - ctrl.Top + 53 <= 10 And triangle28_3.Top - ctrl.Top + 53 >= -10 And triangle28_3.Left - ctrl.Left <= 10 And triangle28_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()


                                        ' chiffre2h is the first operand of row one in this pass,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh

                                        ' Snapping to exactly ctrl.Top - 53 lines the tile up for
                                        ' the exact-equality neighbour and overlap tests that
                                        ' follow.
                                        triangle28_3.Top = ctrl.Top - 53
                                        triangle28_3.Left = ctrl.Left

                                        triangle28_3.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle28_3.Top = triangle28_2.Top
                                        triangle28_3.Left = triangle28_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' A placed tile exactly 30 px to the left, with its "d" entry coded 1 or 4, counts as
            ' a matching neighbour and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle28_3.Top = triangle28_2.Top
                                            triangle28_3.Left = triangle28_2.Left
                                            triangle28_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next
                Next


            End If

            ' A tile exactly 30 px to the right, with its "g" entry coded 2 or 4, also sets trd3
            ' and stores chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle28_3.Left + 30 = ctrl3.Left And triangle28_3.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle28_3.Top = triangle28_2.Top
                                            triangle28_3.Left = triangle28_2.Left
                                            triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next


            End If


            ' This is the occupied-spot check for pass three. The self-exclusion is needed here
            ' for the same reason as in the earlier passes.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                    triangle28_3.Enabled = True
                                    triangle28_3.Top = triangle28_2.Top
                                    triangle28_3.Left = triangle28_2.Left
                                    triangle28_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for pass three pairs chiffre2h with chiffre1b in row one. Row two uses
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then


                Dim calculseul3 As calculseul = New calculseul()

                calculseul3.Show()


                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b

                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 4 against chiffre1b = 1 shows 4 - 1. Only when
                    ' chiffre2h is not greater does chiffre1b come first.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else

                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h


                    End If
                    calculseul3.signe1.Text = ":"
                End If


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
                        mul = Int((2 * 1) * Rnd() + 1)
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


                ' Row three is filled only when trh3 is 1. Otherwise the "/" block below blanks
                ' and disables it.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else

                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' A blanked row also has its result box disabled, so it cannot be answered.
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

                If trd3 = 0 And trh3 = 0 Then

                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If


                ' nombrechiffre & " x" prefixes go on row one always and on rows two and three
                ' only when their flags are set.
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

        ' Only one pass can snap, so at most one of the three flags is 1, and the counter goes up
        ' by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no pass found an anchor, the tile returns to triangle28_2's position without a form
        ' and without counting the drop.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_3.Top = triangle28_2.Top
            triangle28_3.Left = triangle28_2.Left
            Exit Sub
        End If

    End Sub


End Class
