' Handles the mouse release on the piece triangle54_3. A right-click swaps it for triangle54_4;
' any other release tries to snap it next to a piece already placed in Panel1. Three placement
' modes are tried in order, each only when the earlier ones placed nothing: 30 px to the right of
' a placed piece, 30 px to its left, then 53 px above it. Each mode then looks for more placed
' neighbours at fixed offsets. Colour codes from couleur_triangle decide whether a contact is
' allowed, and values from chiffrage supply the numbers, both passed through shared fields. A
' rejected contact, or an odd-numbered placed piece in the same slot, sends the piece back to
' triangle54_2's position and leaves the handler. A successful placement opens a calculseul window
' with one arithmetic row per accepted contact and increments the counter.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Media

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle54_3. The tr flags and the chiffre values
    ''' it uses are class fields rather than locals, so the handler resets the flags itself before
    ''' scanning. The values it leaves in those fields stay visible to the rest of jeua2 after it
    ''' returns.
    ''' </summary>
    Private Sub triangle54_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_3.MouseUpEvent

        ' After the swap to triangle54_4 the handler leaves here, so the placement checks below do
        ' not run for triangle54_3.
        If e.button = 2 Then
            ' Button value 2 is the right button. The visible piece is exchanged for triangle54_4,
            ' which is raised in z-order so that it draws above any overlapping controls in the
            ' panel.
            triangle54_3.Visible = False
            triangle54_4.Visible = True
            triangle54_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only on a left-button release; any other button reaches the
            ' placement checks with the flag as it was.
            _mouseDown = False
        End If

        'ravoir les trg rd rh a 0
        trg1 = 0
        ' All nine flags are fields, so values from an earlier release would otherwise carry over.
        ' trg1, trg2 and trg3 mark which placement mode succeeded; the trd and trh flags of that
        ' mode mark whether the second and third arithmetic rows get filled.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values this piece contributes to each pairing, as the calculseul rows
        ' below show: chiffre1g is paired with a neighbour's "d" value, chiffre1d with a "g"
        ' value, and chiffre1b with an "h" value.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 3

        'verifier si triangle le creer ou pas 
        '1ere ligne
        For a = 1 To 61
            ' Mode 1 scan: b takes 2, 4 and 6, so only names ending in an even number are
            ' candidates, for every a from 1 to 61. The inner loop walks all of Panel1's controls
            ' for each of those 183 names.
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 build "triangle12_4"; a name with no matching
                ' control simply finds nothing in the inner loop.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls


                    ' Only a disabled control counts as a placed piece here. It must also have a
                    ' Top less than socle1.Top minus one triangle1_1 height, which keeps pieces
                    ' lying near socle1 out of mode 1.
                    If ctrl.Name = triangle Then
                        'si il est desactiver et sa position est inferieur a la ligne des chiffres 
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and the key "coul12_4d". The length 12
                            ' exceeds any suffix these loops build, so the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"  'coulX_Xd
                            ' couleur is tested right after this call, so the call is what sets it
                            ' for the key in couleur1. The test that follows accepts triangle54_3
                            ' when its Top is within 10 px of ctrl.Top and its Left within 10 px
                            ' of ctrl.Left + 30. With ctrl at Left 100, Top 200 and a drop at Left
                            ' 137, Top 195, the differences are 7 and -5, so the piece snaps to
                            ' Left 130, Top 200.
                            couleur_triangle()

                            'triangle de gauche
                            If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left + 30) <= 10 And triangle54_3.Left - (ctrl.Left + 30) >= -10 Then

                                'on verifie si continue 
                                If couleur = 1 Or couleur = 4 Then

                                    ' The contact is accepted only for couleur 1 or 4. The same
                                    ' key goes to chiffrage, whose result in chiffred is kept as
                                    ' chiffre2d and paired with chiffre1g in the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    'on place triangle54_3 
                                    triangle54_3.Top = ctrl.Top
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' checks below compare positions with = and no tolerance.
                                    triangle54_3.Left = ctrl.Left + 30
                                    ' Disabling marks triangle54_3 as placed, since every scan
                                    ' here treats only disabled controls as placed pieces. The
                                    ' loops keep running after this match, so any later candidate
                                    ' is compared against the snapped position.
                                    triangle54_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Any other colour on a contact in range rejects the drop.
                                    ' triangle54_3 goes back to triangle54_2's position, and
                                    ' leaving here skips both the counter and the calculseul
                                    ' window.
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If

                    End If

                Next

            Next
        Next

        'si trg1 = 1 
        If trg1 = 1 Then

            'verifier la presence triangle2_2 a gauche et couleur 
            For c = 1 To 61
                ' With triangle54_3 now fixed, look for a placed even-numbered piece exactly 30 px
                ' to its right. Unlike the first scan, this one has no socle1 height limit.
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' Here the candidate's "g" key is read. The position test that
                                ' follows needs ctrl2.Left to equal triangle54_3.Left + 30 and the
                                ' two Tops to be equal, with no tolerance.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                'triangle de gauche
                                If triangle54_3.Left + 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                    'on verifie si continue 
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        ' All four couleur values are accepted on this side;
                                        ' chiffre3g is then paired with chiffre1d in the second
                                        ' row.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A failing colour here undoes the placement. The piece
                                        ' returns to triangle54_2's position and is enabled again,
                                        ' because the mode 1 snap disabled it. trg1 stays 1, but
                                        ' the exit means no window is opened and the counter does
                                        ' not change.
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        triangle54_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next

                Next
            Next

        End If

        If trg1 = 1 Then

            ' Third contact of mode 1 is a placed piece exactly 53 px further down, at Top + 53
            ' with the same Left. For example, triangle54_3 at Top 200 looks for a piece at Top
            ' 253.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' The "h" key is read and only couleur 3 or 4 is accepted; on
                                ' success chiffre4h feeds the third row against chiffre1b.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                'triangle de gauche
                                If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then

                                    'on verifie si continue 
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        ' Rejection restores the home position and the Enabled
                                        ' state, just as the right-hand check does.
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        triangle54_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' creation calculseul si il  y a un triangle 
        For h = 1 To 61
            ' Overlap test: i takes 1, 3 and 5, the odd-numbered names, which include triangle54_3
            ' itself; hence the name exclusion in the test below. A placed odd-numbered piece at
            ' exactly the same Top and Left means the slot is taken.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            'remettre triangle54_3 a sa place 
                            If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                ' The piece is re-enabled and sent back. Exiting here also stops
                                ' modes 2 and 3 from being tried for this release, even when mode
                                ' 1 found nothing.
                                triangle54_3.Enabled = True

                                triangle54_3.Top = triangle54_2.Top
                                triangle54_3.Left = triangle54_2.Left

                                triangle54_3.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' creer une fenetre calculseul avec des chiffres randoms
        If trg1 = 1 Then 'trg1

            ' A new calculseul instance is created for each successful placement and shown before
            ' its controls are filled. Each row gets two operands and a sign chosen by operation:
            ' 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any other value leaves the
            ' operands and signs unassigned here.
            Dim calculseul As New calculseul
            calculseul.Show()

            ' addition
            If operation = 1 Then

                ' Addition keeps a fixed order: the neighbour's value first, this piece's value
                ' second.
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

                ' soustraction
            ElseIf operation = 2 Then

                ' Subtraction puts whichever operand wins the > comparison first. On a tie the
                ' Else branch puts chiffre1g first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "-"

                ' multiplication
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2: 0.3 gives Int(1.6) = 1 and 0.8 gives Int(2.6) = 2.
                ' The product is the same either way; only the display order changes.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "x"

                ' division
            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, so the value that wins the >
                ' comparison is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = ":"

            End If


            ' The second row is filled only when the right-hand neighbour was accepted; otherwise
            ' the "/" block below blanks it.
            If trd1 = 1 Then


                ' addition
                If operation = 1 Then

                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                    ' soustraction
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If
                    calculseul.signe2.Text = "-"

                    ' multiplication
                ElseIf operation = 3 Then

                    ' Each row draws a fresh mul, so the rows are ordered independently of one
                    ' another.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If
                    calculseul.signe2.Text = "x"

                    ' division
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

            ' The third row likewise depends on trh1 and pairs the lower neighbour's chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then

                ' addition
                If operation = 1 Then

                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                    ' soustraction
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"

                    ' multiplication
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b

                    Else

                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h

                    End If
                    calculseul.signe3.Text = "x"

                    ' division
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
            ' A missing contact shows "/" in both operands and in the result box, and disables
            ' that result box so nothing can be typed into it.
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

            ' When only the first row is present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". m1 and m2 always get it, because the first row is always filled in
            ' this block.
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

        ' Mode 2 is tried only when mode 1 placed nothing, and it mirrors mode 1: triangle54_3
        ' snaps 30 px to the left of a placed piece.
        If trg1 = 0 Then

            'verifier si triangle le creer ou pas 
            '1ere ligne
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            'si il est desactiver et sa position est inferieur a la ligne des chiffres 
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This mode reads the candidate's "g" key and accepts all four
                                ' couleur values. The position test accepts triangle54_3 within 10
                                ' px of ctrl.Left - 30 and of ctrl.Top. With ctrl at Left 100, Top
                                ' 200 and a drop at Left 64, Top 208, the differences are 64 - 70
                                ' = -6 and 8, so the piece snaps to Left 70, Top 200.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'triangle de gauche

                                If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left - 30) <= 10 And triangle54_3.Left - (ctrl.Left - 30) >= -10 Then

                                    'on verifie si continue 
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        'on place triangle54_3 
                                        triangle54_3.Top = ctrl.Top
                                        triangle54_3.Left = ctrl.Left - 30
                                        triangle54_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode within this handler and
                                        ' is not read here.
                                        gauche = 1

                                    Else
                                        ' Same rejection as in mode 1: back to the home position,
                                        ' with no counter change and no window.
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next

                Next
            Next

            If trg2 = 1 Then

                'verifier la presence triangle2_2 a gauche et couleur 
                For c = 1 To 61
                    ' Second contact of mode 2 is a placed piece exactly 30 px to the left, read
                    ' through its "d" key and accepted for couleur 1 or 4. chiffre3d then pairs
                    ' with chiffre1g in the second row.
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'triangle de gauche
                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                        'on verifie si continue 
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' Undo the mode 2 placement, re-enabling the piece
                                            ' that was disabled when it snapped.
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next
                Next

            End If

            If trg2 = 1 Then

                ' Third contact of mode 2 works exactly like mode 1's: Top + 53, same Left, "h"
                ' key, couleur 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    'triangle de gauche
                                    If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then

                                        'on verifie si continue 
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' creation calculseul si il  y a un triangle 
            For h = 1 To 61
                ' Same overlap test as in mode 1, run here because triangle54_3 may have been
                ' moved during mode 2.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'remettre triangle54_3 a sa place 
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                    triangle54_3.Enabled = True

                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left

                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' creer une fenetre calculseul avec des chiffres randoms
            If trg2 = 1 Then

                ' Window for mode 2: the first row pairs chiffre2g with chiffre1d. The optional
                ' rows pair chiffre3d with chiffre1g and chiffre4h with chiffre1b, with the same
                ' ordering rules for each operation.
                Dim calculseul As New calculseul
                calculseul.Show()

                ' addition
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                    ' soustraction
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d

                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = "-"

                    ' multiplication
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d

                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = "x"

                    ' division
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


                    ' addition
                    If operation = 1 Then

                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                        ' soustraction
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"

                        ' multiplication
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "x"

                        ' division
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

                    ' addition
                    If operation = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                        ' soustraction
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                        ' multiplication
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If
                        calculseul.signe3.Text = "x"

                        ' division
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

                ' Same placeholders as in mode 1, keyed on the mode 2 flags.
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

        ' il n y a pas de trg1 = 1 ni trg2 = 1
        If trg1 = 0 And trg2 = 0 Then

            ' Mode 3 runs only when neither side placement succeeded. triangle54_3 snaps 53 px
            ' above a placed piece, using the candidate's "h" key with couleur 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            'si il est desactiver et sa position est inferieur a la ligne des chiffres 
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                ' The position test checks triangle54_3.Top - ctrl.Top + 53
                                ' against plus or minus 10, which means a drop within 10 px of
                                ' ctrl.Top - 53, and a Left within 10 px of ctrl.Left. With ctrl
                                ' at Top 200, Left 100 and a drop at Top 140, Left 104, the
                                ' differences are -7 and 4, so the piece snaps to Top 147, Left
                                ' 100.
                                couleur_triangle()
                                'triangle de gauche
                                If triangle54_3.Top - ctrl.Top + 53 <= 10 And triangle54_3.Top - ctrl.Top + 53 >= -10 And triangle54_3.Left - ctrl.Left <= 10 And triangle54_3.Left - ctrl.Left >= -10 Then

                                    'on verifie si continue 
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        'on place triangle54_3 
                                        triangle54_3.Top = ctrl.Top - 53
                                        triangle54_3.Left = ctrl.Left
                                        triangle54_3.Enabled = False
                                        ' trg3 marks mode 3; chiffre2h pairs with chiffre1b in the
                                        ' first row.
                                        trg3 = 1

                                    Else
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next

                Next
            Next

            'verifier triangle d2_2
            If trg3 = 1 Then

                'verifier la presence triangle2_2 a gauche et couleur 
                For c = 1 To 61
                    ' Left neighbour of the mode 3 position: exactly 30 px left, same Top, "d" key
                    ' with couleur 1 or 4. A match is stored as chiffre3d and flagged in trd3.
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'triangle de gauche
                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                        'on verifie si continue 
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next
                Next

            End If

            If trg3 = 1 Then

                ' Right neighbour of the mode 3 position: exactly 30 px right, same Top, "g" key
                ' with any of the four couleur values. A match stores chiffre3g and also sets
                ' trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'triangle de gauche
                                    If triangle54_3.Left + 30 = ctrl3.Left And triangle54_3.Top = ctrl3.Top Then

                                        'on verifie si continue 
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' creation calculseul si il  y a un triangle 
            For h = 1 To 61
                ' The overlap test is repeated for the mode 3 position.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'remettre triangle54_3 a sa place 
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                    triangle54_3.Enabled = True

                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left

                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' creer une fenetre calculseul avec des chiffres randoms
            If trg3 = 1 Then

                ' Window for mode 3: the first row pairs chiffre2h with chiffre1b. The second row
                ' uses chiffre3d with chiffre1g when trd3 is 1, and the third uses chiffre4h with
                ' chiffre1b when trh3 is 1.
                Dim calculseul As New calculseul
                calculseul.Show()

                ' addition
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                    ' soustraction
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h

                    End If
                    calculseul.signe1.Text = "-"

                    ' multiplication
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else

                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h

                    End If
                    calculseul.signe1.Text = "x"

                    ' division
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


                    ' addition
                    If operation = 1 Then

                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                        ' soustraction
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"

                        ' multiplication
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "x"

                        ' division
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

                    ' addition
                    If operation = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                        ' soustraction
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                        ' multiplication
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If
                        calculseul.signe3.Text = "x"

                        ' division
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

                ' Placeholders for mode 3, driven by trd3 and trh3.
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

                ' The m labels follow the mode 3 flags in the same way as in the other modes.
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

        ' Each mode is tried only while no earlier one succeeded, so at most one trg flag is 1.
        ' Each accepted drop therefore adds exactly one to compteurtriangle, which compteur then
        ' shows.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        'tout les trg sont = 0 
        'on remet le triangle54_3 a sa place
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode placed the piece, and this handler never disabled it, so only its position
            ' needs restoring to triangle54_2's.
            triangle54_3.Top = triangle54_2.Top
            triangle54_3.Left = triangle54_2.Left
        End If
    End Sub
End Class
