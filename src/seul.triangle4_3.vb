' Handles the mouse release on the triangle4_3 piece in Panel1. A right click swaps it for
' triangle4_4; otherwise the piece either snaps next to a piece already placed or goes back to
' where triangle4_2 sits. Placement is tried in a fixed order: to the right of a placed
' even-numbered piece, then to its left, then above it. Each later attempt runs only when the
' earlier ones set no flag. After a snap, exact-position searches look for further neighbours,
' whose colour code (read from couleur after couleur_triangle runs on the key in couleur1) must
' accept the contact, and an exact overlap with a placed odd-numbered piece sends the piece back.
' Each accepted contact pairs the neighbour's number, read after chiffrage runs on the key in
' chiffre, with this piece's own number in a new calculseul form, and the shared counter
' compteurtriangle is raised once.
Imports System.Media
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.Media.SoundPlayer

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The trg, trd and trh flags and every chiffre value are shared fields of the form, not
    ''' locals. Their values carry from one step to the next inside this handler. Any Exit Sub below
    ''' leaves them as they stood at that moment and skips the counter update at the end.
    ''' </summary>
    Private Sub triangle4_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_3.MouseUpEvent
        ' The right button swaps this piece for triangle4_4 and brings that one in front of the
        ' others. The placement logic below does not run for triangle4_3.
        If e.button = 2 Then
            triangle4_3.Visible = False
            triangle4_4.Visible = True
            triangle4_4.BringToFront()
            ' Returning here skips the flag reset below, so the flags keep whatever an earlier
            ' release left in them until the next left-button release.
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown; other non-right buttons still go through the placement
        ' logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which contacts this release found: trg1/trg2/trg3 for the first
        ' snap in each of the three attempts, and trd and trh for the extra neighbours of that
        ' attempt. They are cleared first so a previous release cannot open a calculation row now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's three own numbers. They are written to shared fields on each release so the
        ' calculation rows below pair them with the neighbours' numbers. chiffre1g goes with a
        ' neighbour key ending in "d", chiffre1d with one ending in "g", and chiffre1b with one
        ' ending in "h".
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 6
        ' First attempt: scan every name triangle1_2 to triangle61_6 with an even second index.
        ' Each name is compared against all controls of Panel1, so the cost grows with 61 × 3 ×
        ' the number of controls. Names with no matching control are simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = (triangle) Then
                        ' Only pieces already placed (disabled) count as anchors. They must also
                        ' have their top higher than socle1's top minus triangle1_1's height.
                        ' Pieces sitting at or below that line are ignored.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' triangle12_4, the key becomes "coul12_4d", and couleur_triangle is
                            ' then run for that key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around the spot 30 px right of the anchor at
                            ' the same top. Example: anchor at Left 100, Top 200, piece dropped at
                            ' Left 138, Top 193. Then 138 − 130 = 8 and 193 − 200 = −7, both in
                            ' range, so it snaps. A drop at Left 142 gives 12 and is not caught.
                            If triangle4_3.Top - ctrl.Top <= 10 And
                               triangle4_3.Top - ctrl.Top >= -10 And
                               triangle4_3.Left - (ctrl.Left + 30) <= 10 And
                               triangle4_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 1 and 4 accept this contact. Any other code rejects
                                ' the drop outright, even though the position matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The same key is handed to chiffrage, and the neighbour's
                                    ' number is then taken from chiffred into chiffre2d for the
                                    ' first calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact grid spot, 30 px right of
                                    ' the anchor. The exact-equality searches below rely on these
                                    ' aligned coordinates.
                                    triangle4_3.Top = ctrl.Top
                                    triangle4_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Every search in this
                                    ' handler treats Enabled = False as placed.
                                    triangle4_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle4_2's
                                    ' position and stops. No form is opened, and the counter is
                                    ' not raised.
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the piece snapped, look for a placed even-numbered piece exactly 30 px to its right
        ' on the same row. Its key ends in "g" and pairs with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = (triangle2) Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Plain equality works here because every snap sets integer grid
                                ' coordinates directly. A piece off by even 1 px is not treated as
                                ' a neighbour.
                                If triangle4_3.Left + 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept a neighbour on this side. The value
                                    ' read from chiffreg is kept in chiffre3g and trd1 turns on
                                    ' the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the snap. The piece returns
                                        ' to triangle4_2's spot and is re-enabled, because the
                                        ' snap above disabled it and it would otherwise count as
                                        ' placed.
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Then look for a placed even-numbered piece exactly 53 px below with the same left. Its
        ' key ends in "h", codes 2 and 4 accept it, and its number goes to chiffre4h for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = (triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Rejection again undoes the snap and re-enables the piece
                                        ' before leaving, just as for the side neighbour.
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check on the odd-numbered names triangle1_1 to triangle61_5. A placed piece at
        ' exactly this piece's top and left sends it back. It runs whether or not the first
        ' attempt snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = (triangle4) Then
                        If ctrl4.Enabled = False Then
                            ' triangle4_3 itself has the odd index 3 and is disabled after a snap.
                            ' Without the name test it would match its own position, and every
                            ' snap would be undone.
                            If (triangle4_3.Top = ctrl4.Top) And (triangle4_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle4_3") Then
                                triangle4_3.Enabled = True
                                triangle4_3.Top = triangle4_2.Top
                                triangle4_3.Left = triangle4_2.Left
                                triangle4_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A snapped first attempt opens a new calculseul form, which is shown before its labels
        ' are filled. Timer2 is started and valide is set to "1" only in this case.
        If trg1 = 1 Then
            Dim calculseul1 = New calculseul()
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Addition: the neighbour's number comes first and this piece's 8 second. With
            ' chiffre2d = 3, the row reads 3 + 8.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first by the > comparison. With chiffre2d = 3,
                ' the row reads 8 − 3, so the written difference is not negative.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd gives a value from 0 up to but not including 1, so 2 × Rnd + 1 lies in [1,
                ' 3). Int then yields only 1 or 2. Example: Rnd 0.7 gives 2.4, then 2, which puts
                ' this piece's number first.
                Randomize()  'generate a  random number
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. With a neighbour
                ' value of 2, the row reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d. It is
            ' filled only when that contact was accepted.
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
                    Randomize()  'generate a random number
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, following the
            ' same four operation rules.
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
                    Randomize()  'generate a  random number
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no contact gets "/" in both operands and in its result, and its result
            ' box is disabled. This leaves only the rows that exist to be answered.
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
            ' When neither extra row exists, the total box is also disabled, so only the first row
            ' is left active.
            If (trd1 = 0 And trh1 = 0) Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x" (for example "3 x" when nombrechiffre is 3). Labels of unused rows are left as
            ' the form created them.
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

        ' Second attempt, reached only when the first found nothing: snap 30 px left of a placed
        ' even-numbered piece. The anchor's key ends in "g" and pairs with this piece's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window of ±10 px around anchor Left − 30. Example: anchor at
                                ' Left 100 gives a target of 70. A drop at Left 64 gives −6, which
                                ' is in range, and the piece snaps to Left 70.
                                If (triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left - 30) <= 10 And triangle4_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Here codes 3 and 4 accept the anchor. The number read from
                                    ' chiffreg goes to chiffre2g for the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle4_3.Top = ctrl.Top
                                        triangle4_3.Left = ctrl.Left - 30
                                        triangle4_3.Enabled = False
                                        trg2 = 1

                                    Else
                                        ' As in the first attempt, a rejected anchor sends the
                                        ' piece to triangle4_2's spot and ends the handler without
                                        ' trying the third attempt.
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With the piece 30 px left of its anchor, the extra side neighbour is sought exactly
            ' 30 px further left. Its "d" key is accepted on codes 1 and 4 and pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The lower-neighbour search is the same as in the first attempt: exactly 53 px below,
            ' "h" key, codes 2 or 4, into chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap check is repeated for this attempt, so a snap landing exactly on a
            ' placed odd-numbered piece is undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then
                            If ctrl4.Enabled = False Then
                                If (triangle4_3.Top = ctrl4.Top) And (triangle4_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle4_3") Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The form is filled like the first attempt's, but with the sides mirrored. The first
            ' row pairs chiffre2g with chiffre1d, and the second pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul1 = New calculseul()
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first ordering applies here too. For example, with chiffre2g = 5
                    ' and chiffre1d = 1, the row reads 5 − 1.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()  'generate a  random number
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                ' The second row appears only if the left neighbour was accepted in this attempt
                ' (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()  'generate a  random number
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the same chiffre4h field as the first attempt. It is read
                ' here only when trh2 was set in this release.
                If trh2 = 1 Then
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
                        Randomize()  'generate a  random number
                        mul = Int((2 * Rnd()) + 1)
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
                ' The placeholders and disabled result boxes follow the trd2 and trh2 flags of
                ' this attempt.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first attempt, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when both side attempts found nothing: snap directly above a
        ' placed even-numbered piece. The anchor's key ends in "h" and pairs with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical test measures the distance from 53 px above the
                                ' anchor. Example: anchor Top 300, drop Top 255 gives 255 − 300 +
                                ' 53 = 8, which is in range, and the piece snaps to Top 247. The
                                ' left must lie within ±10 px of the anchor's left.
                                If (triangle4_3.Top - ctrl.Top + 53 <= 10 And triangle4_3.Top - ctrl.Top + 53 >= -10 And triangle4_3.Left - ctrl.Left <= 10 And triangle4_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece 53 px higher keeps it on the same grid
                                        ' the exact searches use. Under this attempt, the anchor
                                        ' sits where the lower-neighbour tests of the other
                                        ' attempts look.
                                        triangle4_3.Top = ctrl.Top - 53
                                        triangle4_3.Left = ctrl.Left
                                        triangle4_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Extra side neighbour 30 px to the left, with a "d" key accepted on codes 1 or 4. Its
            ' number goes to chiffre3d, and trd3 turns on the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Extra side neighbour 30 px to the right, with a "g" key accepted on codes 3 or 4. On
            ' a wrong code the snap is undone, as for the other neighbours.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle4_3.Left + 30) = ctrl3.Left And triangle4_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check is repeated once more for a snap made by the third attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then
                            If ctrl4.Enabled = False Then
                                If (triangle4_3.Top = ctrl4.Top) And (triangle4_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle4_3") Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The first row here pairs chiffre2h, the number of the piece below, with chiffre1b.
            ' The other rows follow the trd3 and trh3 flags.
            If trg3 = 1 Then
                Dim calculseul1 = New calculseul()
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()  'generate a  random number
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                ' When trd3 is set, the second row pairs chiffre3d with chiffre1g, with the same
                ' operator rules as the other rows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()  'generate a  random number
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                ' The third row is written only when trh3 is 1.
                If trh3 = 1 Then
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
                        Randomize()  'generate a  random number
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a contact in this attempt get the same "/" placeholders and
                ' disabled boxes as in the other attempts.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier labels follow trd3 and trh3 in the same way.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' When no attempt snapped, the piece goes back to triangle4_2's position and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_3.Top = triangle4_2.Top
            triangle4_3.Left = triangle4_2.Left
        End If
        ' The counter rises by one for each release that ends in a snap, however many neighbours
        ' were accepted. Releases that left early through Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
        End If
        ' compteur is refreshed on every release that reaches the end, including releases where
        ' nothing was placed.
        compteur.Text = compteurtriangle
    End Sub

End Class
