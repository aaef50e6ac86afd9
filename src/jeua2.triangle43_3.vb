' Handles the release of the draggable piece triangle43_3 on Panel1. A right click swaps it for
' triangle43_4; any other release tries to snap it next to an already placed, disabled piece with
' an even suffix, first to that piece's right, then to its left, then above it, each within a 10
' px window. Every snap checks the colour code of the touching side through couleur1 and
' couleur_triangle, then fetches that side's number through chiffre and chiffrage into shared
' fields. A mismatch, or landing exactly on a placed odd-suffixed piece, sends the piece back to
' triangle43_2's position and ends the handler. A successful placement opens a calculseul window
' with up to three arithmetic rows for the shared operation code, each pairing a neighbour's
' number with this piece's own side numbers 3, 3 and 4, and raises the placement counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Each release re-evaluates the placement from scratch: every neighbour flag is cleared before
    ''' any search, so nothing from an earlier drop carries into this one.
    ''' </summary>
    Private Sub triangle43_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_3.MouseUpEvent
        'soit gauche soit droit soit au-dessus

        If e.button = 2 Then
            triangle43_3.Visible = 0
            triangle43_4.Visible = 1
            ' BringToFront keeps the shown replacement above the other controls in the panel so it
            ' can be picked up next.
            triangle43_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any button other than 1 or 2 still
        ' runs the placement below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False


        ' Three flag sets, one per placement: set 1 is for sitting right of a piece, set 2 for
        ' left of it, set 3 for above it. In each set the g flag marks the first contact that
        ' decides the placement, and the d and h flags mark the extra neighbours found afterwards.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's own sides, left, right and bottom. Each one becomes the
        ' partner operand for whichever neighbour touches that side.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 4
        '*************************************************************************************************************************************************************
        'triangle a droite
        '************************************************************************************************************************************************************

        'chiffre 2d

        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are candidate neighbours. Rows 1 to 61 are named
            ' and each name is matched against every control in Panel1, so a drop scans 183 names
            ' times the panel's control count. A name with no matching control simply finds
            ' nothing.
            For b = 2 To 6 Step 2
                ' The name is rebuilt for every combination and compared as a string with each
                ' control's Name.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A neighbour counts only when disabled, the state this handler gives a
                        ' piece once it has snapped. Its Top must also lie above socle1.Top minus
                        ' one triangle1_1 height.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d". The last letter picks the touching
                            ' side, here the neighbour's d side. couleur1 must be set before
                            ' couleur_triangle is called, and couleur is tested straight after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The window is ±10 px on Top and ±10 px around the neighbour's Left
                            ' plus 30. Example: a neighbour at Left 100 and Top 200 with a drop at
                            ' Left 137 and Top 205 gives 137 - 130 = 7 and 205 - 200 = 5, both
                            ' inside, so the piece snaps to Left 130, Top 200.
                            If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left + 30) <= 10 And triangle43_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept contact on this side; any other
                                ' code inside the window rejects the drop.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre carries the same side key into chiffrage, and the
                                    ' value then read from chiffred is kept as chiffre2d, the
                                    ' neighbour's number for the first row of the sum.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, because the later neighbour
                                    ' searches test equality at offsets of exactly 30 horizontally
                                    ' and 53 vertically. Disabling the piece marks it as placed,
                                    ' by the same test used here for other pieces.
                                    triangle43_3.Top = ctrl.Top
                                    triangle43_3.Left = ctrl.Left + 30
                                    triangle43_3.Enabled = 0
                                    ' trg1 = 1 gates the two extra-neighbour searches and the form
                                    ' below. It also stops the left and above placements from
                                    ' being tried.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle43_2's
                                    ' position and the handler ends with no form and no counter
                                    ' change. The scan does not stop after a good snap, so a later
                                    ' even-named control inside the window of the new position can
                                    ' still reject the piece or move it again.
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    Exit Sub


                                End If

                            End If
                        End If


                    End If

                Next

            Next
        Next
        'chiffre supérieur droit
        If trg1 = 1 Then
            ' This search runs only after a snap, so equality is enough. A placed control at the
            ' same Top whose Left is this piece's Left plus 30 is the neighbour on the right.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = 0 Then
                                ' The right-hand neighbour touches with its g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_3.Left + 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted here; any other code
                                    ' rejects the whole drop, even though the first contact was
                                    ' fine.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the sum, paired with
                                        ' this piece's right number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here also re-enables the piece, undoing the
                                        ' Enabled = 0 set at the snap so it can be dragged again.
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        triangle43_3.Enabled = 1
                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If

                    Next

                Next
            Next
        End If
        '======chiffre inférieur droit
        If trg1 = 1 Then
            ' A placed control 53 px lower at the same Left is the neighbour underneath. Its h
            ' side is looked up, and only codes 2 and 4 are accepted.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h fills the third row, paired with the bottom
                                        ' number chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        triangle43_3.Enabled = 1
                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If

                    Next

                Next
            Next
        End If
        'calculs
        For h = 1 To 61
            ' Overlap check over names ending in _1, _3 or _5: a disabled one at exactly this
            ' piece's Top and Left means the spot is taken. The name test skips this piece itself,
            ' which has an odd suffix and may now be disabled.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = 0 Then
                            ' This check runs even when no snap happened. A hit returns the piece
                            ' and ends the handler before any form or counter update.
                            If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                triangle43_3.Enabled = 1
                                triangle43_3.Top = triangle43_2.Top
                                triangle43_3.Left = triangle43_2.Left
                                triangle43_3.Enabled = 1
                                Exit Sub


                            End If
                        End If

                    End If
                Next

            Next
        Next
        ' A new calculseul window opens for each successful right-of placement. Its rows are
        ' filled according to the shared operation code: 1 is add, 2 subtract, 3 multiply, 4
        ' divide.
        If trg1 = 1 Then
            Dim laflechegauche As New calculseul
            laflechegauche.Show()
            ' For addition the neighbour's number comes first and the piece's own number second.
            If operation = 1 Then
                laflechegauche.chiffre1.Text = chiffre2d
                laflechegauche.chiffre2.Text = chiffre1g
                laflechegauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d = 5 and chiffre1g = 3
                ' the row reads 5 - 3, and with 3 and 5 it also reads 5 - 3; equal values take the
                ' Else order.
                If chiffre2d > chiffre1g Then
                    laflechegauche.chiffre1.Text = chiffre2d
                    laflechegauche.chiffre2.Text = chiffre1g

                Else
                    laflechegauche.chiffre1.Text = chiffre1g
                    laflechegauche.chiffre2.Text = chiffre2d

                End If
                laflechegauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random: Rnd gives a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. Rnd = 0.7 gives Int(2.4) = 2, which puts the own number
                ' first. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    laflechegauche.chiffre1.Text = chiffre2d
                    laflechegauche.chiffre2.Text = chiffre1g
                Else
                    laflechegauche.chiffre1.Text = chiffre1g
                    laflechegauche.chiffre2.Text = chiffre2d

                End If

                laflechegauche.signe1.Text = "x"
            ElseIf operation = 4 Then


                ' Division uses the same larger-first rule as subtraction, only with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    laflechegauche.chiffre1.Text = chiffre2d
                    laflechegauche.chiffre2.Text = chiffre1g

                Else
                    laflechegauche.chiffre1.Text = chiffre1g
                    laflechegauche.chiffre2.Text = chiffre2d

                End If
                laflechegauche.signe1.Text = ":"

            End If
            ' The second row appears only if the right-hand neighbour was found. It pairs that
            ' neighbour's g number with chiffre1d under the same ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then

                    laflechegauche.chiffre3.Text = chiffre3g
                    laflechegauche.chiffre4.Text = chiffre1d
                    laflechegauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        laflechegauche.chiffre3.Text = chiffre3g
                        laflechegauche.chiffre4.Text = chiffre1d

                    Else
                        laflechegauche.chiffre3.Text = chiffre1d
                        laflechegauche.chiffre4.Text = chiffre3g

                    End If
                    laflechegauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        laflechegauche.chiffre3.Text = chiffre3g
                        laflechegauche.chiffre4.Text = chiffre1d

                    Else
                        laflechegauche.chiffre3.Text = chiffre1d
                        laflechegauche.chiffre4.Text = chiffre3g

                    End If

                    laflechegauche.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        laflechegauche.chiffre3.Text = chiffre3g
                        laflechegauche.chiffre4.Text = chiffre1d

                    Else
                        laflechegauche.chiffre3.Text = chiffre1d
                        laflechegauche.chiffre4.Text = chiffre3g

                    End If
                    laflechegauche.signe2.Text = ":"


                End If
            End If
            ' The third row appears only if the neighbour below was found, pairing its h number
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    laflechegauche.chiffre5.Text = chiffre4h
                    laflechegauche.chiffre6.Text = chiffre1b

                    laflechegauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        laflechegauche.chiffre5.Text = chiffre4h
                        laflechegauche.chiffre6.Text = chiffre1b

                    Else
                        laflechegauche.chiffre5.Text = chiffre1b

                        laflechegauche.chiffre6.Text = chiffre4h

                    End If
                    laflechegauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        laflechegauche.chiffre5.Text = chiffre4h
                        laflechegauche.chiffre6.Text = chiffre1b

                    Else
                        laflechegauche.chiffre5.Text = chiffre1b
                        laflechegauche.chiffre6.Text = chiffre4h

                    End If

                    laflechegauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        laflechegauche.chiffre5.Text = chiffre4h
                        laflechegauche.chiffre6.Text = chiffre1b

                    Else
                        laflechegauche.chiffre5.Text = chiffre1b
                        laflechegauche.chiffre6.Text = chiffre4h

                    End If
                    laflechegauche.signe3.Text = ":"

                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables that row's result box.
            If trd1 = 0 Then
                laflechegauche.chiffre3.Text = "/"

                laflechegauche.chiffre4.Text = "/"


                laflechegauche.resultat2.Text = "/"

                laflechegauche.resultat2.Enabled = 0

            End If
            If trh1 = 0 Then
                laflechegauche.chiffre5.Text = "/"

                laflechegauche.chiffre6.Text = "/"

                laflechegauche.resultat3.Text = "/"

                laflechegauche.resultat3.Enabled = 0
            End If
            ' The total is disabled only when both extra rows are absent, so a placement with a
            ' single contact shows just the first row and its result.
            If trd1 = 0 And trh1 = 0 Then

                laflechegauche.total.Text = "/"
                laflechegauche.total.Enabled = 0

            End If
            ' When chiffremultiple is 1, each shown operand gets a label made of nombrechiffre
            ' followed by " x". Rows 2 and 3 get it only when they are filled.
            If chiffremultiple = 1 Then
                laflechegauche.m1.Text = nombrechiffre & " x"
                laflechegauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    laflechegauche.m3.Text = nombrechiffre & " x"
                    laflechegauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    laflechegauche.m5.Text = nombrechiffre & " x"
                    laflechegauche.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '*************************************************************************************************************************************************************
        'triangle a gauche
        '************************************************************************************************************************************************************
        If trg1 = 0 Then
            'chiffre 2g

            For a = 1 To 61
                ' This scan is reached only when no right-of snap happened. It runs over the same
                ' even-suffixed names, now for a neighbour to the right of the drop point, so this
                ' piece lands 30 px to its left.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the neighbour touches with its g side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is centred on the neighbour's Left minus 30. Example:
                                ' a neighbour at Left 100 and a drop at Left 65 give 65 - 70 = -5,
                                ' inside ±10, so the piece snaps to Left 70.
                                If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left - 30) <= 10 And triangle43_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any colour code from 1 to 4 is accepted for this contact.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_3.Top = ctrl.Top
                                        triangle43_3.Left = ctrl.Left - 30
                                        triangle43_3.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only in this branch and is never cleared
                                        ' in this handler.
                                        gauche = 1

                                    Else

                                        ' A mismatch returns the piece and ends the handler, so
                                        ' the above placement is never tried after a failed left
                                        ' contact.
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If

                    Next

                Next
            Next
            'chiffre supérieur gauche
            If trg2 = 1 Then
                ' The second neighbour for the left placement sits at Left minus 30 on the same
                ' Top, further left. Its d side is read, and only codes 1 and 4 are accepted.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes the second row, paired with this
                                            ' piece's left number chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection re-enables the piece, just as in the
                                            ' right-of search.
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If


                            End If

                        Next

                    Next
                Next
            End If
            'chiffre inférieur gauche
            If trg2 = 1 Then
                ' This is the same below-neighbour test as in the right placement. It writes the
                ' shared chiffre4h and sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If
                                End If


                            End If

                        Next

                    Next
                Next
            End If
            'calculs
            For h = 1 To 61
                ' The overlap check repeats here so it also covers the position reached by a
                ' left-of snap.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = 1
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = 1
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next

                Next
            Next
            ' The window is built as in the right-of case, with pairs swapped to match the sides.
            ' The main neighbour's g number goes against chiffre1d, the far-left neighbour's d
            ' number against chiffre1g, and the lower neighbour's h number against chiffre1b.
            If trg2 = 1 Then
                Dim laflechedroite As New calculseul
                laflechedroite.Show()
                If operation = 1 Then

                    laflechedroite.chiffre1.Text = chiffre2g
                    laflechedroite.chiffre2.Text = chiffre1d
                    laflechedroite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 2 and chiffre1d = 3 fail the test, so chiffre1 shows 3
                    ' and chiffre2 shows 2.
                    If chiffre2g > chiffre1d Then
                        laflechedroite.chiffre1.Text = chiffre2g
                        laflechedroite.chiffre2.Text = chiffre1d

                    Else

                        laflechedroite.chiffre1.Text = chiffre1d

                        laflechedroite.chiffre2.Text = chiffre2g

                    End If
                    laflechedroite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        laflechedroite.chiffre1.Text = chiffre2g

                        laflechedroite.chiffre2.Text = chiffre1d

                    Else
                        laflechedroite.chiffre1.Text = chiffre1d

                        laflechedroite.chiffre2.Text = chiffre2g

                    End If
                    laflechedroite.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        laflechedroite.chiffre1.Text = chiffre2g

                        laflechedroite.chiffre2.Text = chiffre1d

                    Else
                        laflechedroite.chiffre1.Text = chiffre1d

                        laflechedroite.chiffre2.Text = chiffre2g

                    End If
                    laflechedroite.signe1.Text = ":"

                End If
                ' The second row shows only when the far-left neighbour set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then

                        laflechedroite.chiffre3.Text = chiffre3d
                        laflechedroite.chiffre4.Text = chiffre1g
                        laflechedroite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            laflechedroite.chiffre3.Text = chiffre3d
                            laflechedroite.chiffre4.Text = chiffre1g

                        Else
                            laflechedroite.chiffre3.Text = chiffre1g

                            laflechedroite.chiffre4.Text = chiffre3d

                        End If
                        laflechedroite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            laflechedroite.chiffre3.Text = chiffre3d
                            laflechedroite.chiffre4.Text = chiffre1g

                        Else
                            laflechedroite.chiffre3.Text = chiffre1g

                            laflechedroite.chiffre4.Text = chiffre3d

                        End If

                        laflechedroite.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            laflechedroite.chiffre3.Text = chiffre3d

                            laflechedroite.chiffre4.Text = chiffre1g

                        Else
                            laflechedroite.chiffre3.Text = chiffre1g

                            laflechedroite.chiffre4.Text = chiffre3d

                        End If
                        laflechedroite.signe2.Text = ":"



                    End If
                End If
                ' The third row shows only when the neighbour below set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        laflechedroite.chiffre5.Text = chiffre4h

                        laflechedroite.chiffre6.Text = chiffre1b

                        laflechedroite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            laflechedroite.chiffre5.Text = chiffre4h

                            laflechedroite.chiffre6.Text = chiffre1b

                        Else
                            laflechedroite.chiffre5.Text = chiffre1b
                            laflechedroite.chiffre6.Text = chiffre4h

                        End If
                        laflechedroite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            laflechedroite.chiffre5.Text = chiffre4h
                            laflechedroite.chiffre6.Text = chiffre1b

                        Else
                            laflechedroite.chiffre5.Text = chiffre1b

                            laflechedroite.chiffre6.Text = chiffre4h

                        End If

                        laflechedroite.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            laflechedroite.chiffre5.Text = chiffre4h
                            laflechedroite.chiffre6.Text = chiffre1b

                        Else
                            laflechedroite.chiffre5.Text = chiffre1b
                            laflechedroite.chiffre6.Text = chiffre4h

                        End If
                        laflechedroite.signe3.Text = ":"

                    End If
                End If
                ' Absent rows are blanked and their result boxes disabled, by the same rule as in
                ' the right-of window.
                If trd2 = 0 Then
                    laflechedroite.chiffre3.Text = "/"


                    laflechedroite.chiffre4.Text = "/"


                    laflechedroite.resultat2.Text = "/"

                    laflechedroite.resultat2.Enabled = 0

                End If
                If trh2 = 0 Then
                    laflechedroite.chiffre5.Text = "/"

                    laflechedroite.chiffre6.Text = "/"

                    laflechedroite.resultat3.Text = "/"

                    laflechedroite.resultat3.Enabled = 0

                End If
                ' The total is disabled only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then

                    laflechedroite.total.Text = "/"
                    laflechedroite.total.Enabled = 0

                End If
                ' Prefix labels follow chiffremultiple, by the same rule as in the right-of
                ' window.
                If chiffremultiple = 1 Then
                    laflechedroite.m1.Text = nombrechiffre & " x"
                    laflechedroite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        laflechedroite.m3.Text = nombrechiffre & " x"
                        laflechedroite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        laflechedroite.m5.Text = nombrechiffre & " x"
                        laflechedroite.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        '*************************************************************************************************************************************************************
        'triangle en haut
        '************************************************************************************************************************************************************

        If trg1 = 0 And trg2 = 0 Then
            'chiffre 2h

            For a = 1 To 61
                ' The above placement is tried only when neither side placement happened. The
                ' piece should end 53 px above the neighbour's Top, at the same Left.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The neighbour underneath touches with its h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()
                                ' Adding 53 recentres the vertical window. Example: a neighbour at
                                ' Top 200 and a drop at Top 150 give 150 - 200 + 53 = 3, inside
                                ' ±10, so the piece snaps to Top 147. Left must be within 10 px of
                                ' the neighbour's Left.
                                If triangle43_3.Top - ctrl.Top + 53 <= 10 _
                                        And triangle43_3.Top - ctrl.Top + 53 >= -10 _
                                        And triangle43_3.Left - ctrl.Left <= 10 _
                                        And triangle43_3.Left - ctrl.Left >= -10 Then
                                    ' Only codes 2 and 4 are accepted, the same set used for
                                    ' neighbours underneath in the side placements.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The snap puts the piece exactly 53 px over the
                                        ' neighbour, then disables it to mark it as placed.
                                        triangle43_3.Top = ctrl.Top - 53
                                        triangle43_3.Left = ctrl.Left
                                        triangle43_3.Enabled = 0


                                        trg3 = 1

                                    Else
                                        ' A mismatch returns the piece and ends the handler
                                        ' without opening a form.
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If

                    Next

                Next
            Next
            'chiffre supérieur gauche
            If trg3 = 1 Then
                ' The extra neighbour on the left sits at Left minus 30 on the same Top. It is
                ' read through its d side and stored in chiffre3d with trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        ' Only codes 1 and 4 pass, matching the d-side rule used
                                        ' elsewhere.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If
                                End If


                            End If

                        Next

                    Next
                Next
            End If
            'chiffre inférieur droit
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_3.Left + 30 = ctrl3.Left And triangle43_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = 1
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next
                Next
            End If
            'calculs
            For h = 1 To 61
                ' The overlap check repeats for the above position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And ctrl4.Name <> "triangle43_3" Then
                                    triangle43_3.Enabled = 1
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    triangle43_3.Enabled = 1
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next

                Next
            Next
            ' In the window for the above placement, the first row pairs chiffre2h, the number
            ' under this piece, with its bottom number chiffre1b.
            If trg3 = 1 Then
                Dim laflechehaut As New calculseul
                laflechehaut.Show()
                If operation = 1 Then

                    laflechehaut.chiffre1.Text = chiffre2h
                    laflechehaut.chiffre2.Text = chiffre1b
                    laflechehaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 6 and chiffre1b = 4 give "6 - 4" for subtraction and "6
                    ' : 4" for division. If chiffre2h were 4 and chiffre1b were 6, the order would
                    ' flip to 6 first.
                    If chiffre2h > chiffre1b Then
                        laflechehaut.chiffre1.Text = chiffre2h

                        laflechehaut.chiffre2.Text = chiffre1b

                    Else
                        laflechehaut.chiffre1.Text = chiffre1b
                        laflechehaut.chiffre2.Text = chiffre2h

                    End If
                    laflechehaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        laflechehaut.chiffre1.Text = chiffre2h

                        laflechehaut.chiffre2.Text = chiffre1b

                    Else
                        laflechehaut.chiffre1.Text = chiffre1b

                        laflechehaut.chiffre2.Text = chiffre2h

                    End If

                    laflechehaut.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        laflechehaut.chiffre1.Text = chiffre2h

                        laflechehaut.chiffre2.Text = chiffre1b

                    Else
                        laflechehaut.chiffre1.Text = chiffre1b

                        laflechehaut.chiffre2.Text = chiffre2h

                    End If
                    laflechehaut.signe1.Text = ":"


                End If

                ' The second row pairs chiffre3d with the piece's left number chiffre1g when trd3
                ' is set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        laflechehaut.chiffre3.Text = chiffre3d
                        laflechehaut.chiffre4.Text = chiffre1g
                        laflechehaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            laflechehaut.chiffre3.Text = chiffre3d
                            laflechehaut.chiffre4.Text = chiffre1g

                        Else

                            laflechehaut.chiffre3.Text = chiffre1g

                            laflechehaut.chiffre4.Text = chiffre3d

                        End If
                        laflechehaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            laflechehaut.chiffre3.Text = chiffre3d
                            laflechehaut.chiffre4.Text = chiffre1g

                        Else

                            laflechehaut.chiffre3.Text = chiffre1g

                            laflechehaut.chiffre4.Text = chiffre3d

                        End If

                        laflechehaut.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            laflechehaut.chiffre3.Text = chiffre3d

                            laflechehaut.chiffre4.Text = chiffre1g

                        Else

                            laflechehaut.chiffre3.Text = chiffre1g

                            laflechehaut.chiffre4.Text = chiffre3d

                        End If
                        laflechehaut.signe2.Text = ":"

                    End If
                End If

                'chiffre le haut haut a gauche
                If trh3 = 1 Then
                    If operation = 1 Then

                        laflechehaut.chiffre5.Text = chiffre4h
                        laflechehaut.chiffre6.Text = chiffre1b
                        laflechehaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            laflechehaut.chiffre5.Text = chiffre4h
                            laflechehaut.chiffre6.Text = chiffre1b

                        Else
                            laflechehaut.chiffre5.Text = chiffre1b

                            laflechehaut.chiffre6.Text = chiffre4h

                        End If
                        laflechehaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            laflechehaut.chiffre5.Text = chiffre4h
                            laflechehaut.chiffre6.Text = chiffre1b

                        Else
                            laflechehaut.chiffre5.Text = chiffre1b
                            laflechehaut.chiffre6.Text = chiffre4h

                        End If

                        laflechehaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            laflechehaut.chiffre5.Text = chiffre4h
                            laflechehaut.chiffre6.Text = chiffre1b
                        Else
                            laflechehaut.chiffre5.Text = chiffre1b
                            laflechehaut.chiffre6.Text = chiffre4h

                        End If
                        laflechehaut.signe3.Text = ":"

                    End If
                End If
                ' Rows 2 and 3 are blanked according to trd3 and trh3, as in the other two
                ' windows.
                If trd3 = 0 Then
                    laflechehaut.chiffre3.Text = "/"

                    laflechehaut.chiffre4.Text = "/"

                    laflechehaut.resultat2.Text = "/"

                    laflechehaut.resultat2.Enabled = 0

                End If
                If trh3 = 0 Then
                    laflechehaut.chiffre5.Text = "/"

                    laflechehaut.chiffre6.Text = "/"

                    laflechehaut.resultat3.Text = "/"

                    laflechehaut.resultat3.Enabled = 0
                End If
                ' With both flags at 0 the total field shows "/" and is disabled.
                If trd3 = 0 And trh3 = 0 Then

                    laflechehaut.total.Text = "/"
                    laflechehaut.total.Enabled = 0

                End If
                ' Prefix labels are handled as in the other two windows.
                If chiffremultiple = 1 Then
                    laflechehaut.m1.Text = nombrechiffre & " x"
                    laflechehaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        laflechehaut.m3.Text = nombrechiffre & " x"
                        laflechehaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        laflechehaut.m5.Text = nombrechiffre & " x"
                        laflechehaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' The counter rises by one for each drop that reached any of the three placements, and
        ' compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no placement happened, the piece goes back to triangle43_2's position. This catches
        ' drops that fell inside no window, which none of the earlier paths return.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle43_3.Top = triangle43_2.Top
            triangle43_3.Left = triangle43_2.Left

        End If

    End Sub

End Class
