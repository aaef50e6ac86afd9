' Handles the release of the dragged triangle piece triangle39_5 on Panel1. A right release swaps
' it for triangle39_6. A left release tries to snap it against a triangle already placed, then
' opens a calculseul form filled with arithmetic exercises. Placement is tried in a fixed order:
' first a neighbour on the piece's left, then one on its right, then one below it; each accepted
' first neighbour leads to two exact-position searches for more touching triangles. Every
' candidate edge is checked through the shared couleur1/couleur_triangle and chiffre/chiffrage
' pairs, whose results come back in couleur and in chiffred, chiffreg or chiffreh. A colour
' mismatch or an overlap sends the piece back to triangle39_2's position and ends the handler
' before any form opens, while the trg/trd/trh flags decide which rows of the form are filled.
Imports System.Drawing.Imaging 'remplacer la bibliothèque "SytemDrawingImaging" par la déclaration d'imports
Imports System.Globalization 'permet la reconnaissance des chiffres à virgule sous format *,* ou *.*
Imports System.Resources
Imports System.Threading.Thread
Imports AxTransPicture.TransPicture
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Enabled = False is used throughout as the mark of a triangle fixed on the board: the handler
    ''' disables triangle39_5 when it snaps and re-enables it whenever it sends the piece back, and
    ''' every search below only considers disabled controls.
    ''' </summary>
    Private Sub triangle39_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_5.MouseUpEvent

        ' Only the visible piece is swapped on a right click. The neighbour search below does not
        ' run after a right release.
        If e.button = 2 Then 'rotatiob droit de la opile d'éponges
            ' triangle39_6 is made visible without being moved, so it appears wherever it
            ' currently sits.
            triangle39_5.Visible = False
            triangle39_6.Visible = True
            triangle39_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any other button code keeps it set
        ' but still goes through the whole placement search below.
        If e.button = 1 Then : _mouseDown = False 'fin du mouvement de la pile d'éponges
        End If

        ' All nine flags are class fields shared with earlier drops, so they are reset on each
        ' release; trgN marks the first neighbour found in branch N, trdN and trhN the two further
        ' neighbours, and later blocks test them to choose the rows of the form.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' The piece's own operand values for its left, right and bottom edges; each is later
        ' paired with the value read from the edge it touches: g with a neighbour's d, d with a
        ' neighbour's g, b with a neighbour's h.
        chiffre1g = 9 : chiffre1d = 3 : chiffre1b = 6


        ' Builds every name from triangle1_2 to triangle61_6 with an even second index, 61 x 3 =
        ' 183 names, each compared against a full pass over Panel1.Controls; only controls
        ' actually present can match.
        For a = 1 To 61 'recherche du triangle 1 voisin de droite de la pile
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A first neighbour must already be placed and sit higher than socle1.Top
                        ' minus triangle1_1.Height, so triangles at the socle1 row never count;
                        ' the second-level searches below apply no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d"; couleur_triangle then
                            ' leaves the code for that edge in couleur, which is only read if the
                            ' proximity test passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                            ' Snap window of 10 pixels either way around the spot 30 pixels right
                            ' of the neighbour at the same Top: with the neighbour at Left 100,
                            ' Top 200, a drop at Left 135, Top 195 gives 135 - 130 = 5 and 195 -
                            ' 200 = -5, both inside, so the piece snaps to Left 130, Top 200.
                            If ((triangle39_5.Top - ctrl.Top <= 10) And (triangle39_5.Top - ctrl.Top >= -10)) And ((triangle39_5.Left - (ctrl.Left + 30) <= 10) And (triangle39_5.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Codes 3 and 4 accept the match on the neighbour's d edge; any
                                ' other code refuses the drop at once, returning the piece to
                                ' triangle39_2's position before the other branches are tried.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage() : chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the second-level
                                    ' searches below rely on strict equality rather than a
                                    ' tolerance window.
                                    triangle39_5.Top = ctrl.Top : triangle39_5.Left = ctrl.Left + 30 : triangle39_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next

        Next

        ' Second level for branch 1: a placed triangle exactly 30 pixels to the right at the same
        ' Top touches the piece's right edge, so its g edge is checked, codes 2 or 4 accepted, and
        ' its value kept in chiffre3g.
        If trg1 = 1 Then 'recherche du triangle 3 extérieur droit de le pile
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                                If (triangle39_5.Left + 30 = ctrl2.Left) And (triangle39_5.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage() : chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on any touching edge cancels the whole
                                        ' placement, including the first-level snap already made,
                                        ' and re-enables the piece.
                                        triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If


        ' Third search for branch 1: a placed triangle exactly 53 pixels lower at the same Left
        ' touches the piece's bottom, so its h edge must carry code 1 or 4 and its value goes to
        ' chiffre4h.
        If trg1 = 1 Then 'recherche du triangle 4 extérieur haut de le pile
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                If (triangle39_5.Top + 53 = ctrl3.Top) And (triangle39_5.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage() : chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Overlap guard on odd-indexed triangles: a placed one at exactly the same Top and Left
        ' means the spot is taken, so the piece goes back. The name test is needed because
        ' triangle39_5 is itself odd-indexed and disabled after snapping, so it would otherwise
        ' match itself. Because this runs before the form is created, a refused drop never opens
        ' one.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' From here the form is filled only for branch 1; operation chooses the operator for every
        ' row: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":".
        If trg1 = 1 Then
            ' A new calculseul form is created for each accepted drop and shown non-modally, so
            ' the handler keeps running and writes into its controls after Show.
            Dim calculseul = New calculseul
            calculseul.Show()
            ' Timer2 is started and valide set to "1" only on this path, that is only once a first
            ' neighbour matched and no overlap was found.
            Timer2.Enabled = True : valide.Text = "1"

            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g : calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first: with chiffre2d = 4
                ' and chiffre1g = 9 the row reads 9 - 4. Equal values take the Else branch,
                ' putting the piece's own value first.
                If chiffre2d > chiffre1g Then calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g Else calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds:
                ' Rnd = 0.73 gives Int(2.46) = 2, putting the piece's own value first. Only the
                ' display order is randomised, since the product does not depend on it.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g Else calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering rule as subtraction, the operand that compares
                ' greater going first.
                If chiffre2d > chiffre1g Then calculseul.chiffre1.Text = chiffre2d : calculseul.chiffre2.Text = chiffre1g Else calculseul.chiffre1.Text = chiffre1g : calculseul.chiffre2.Text = chiffre2d
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched, pairing its value with
            ' chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d : calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d Else calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d Else calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then calculseul.chiffre3.Text = chiffre3g : calculseul.chiffre4.Text = chiffre1d Else calculseul.chiffre3.Text = chiffre1d : calculseul.chiffre4.Text = chiffre3g
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbour below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b : calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" in both operands and in their answer box, and
            ' resultat2 or resultat3 is disabled so only matched edges can be answered.
            If trd1 = 0 Then : calculseul.chiffre3.Text = "/" : calculseul.chiffre4.Text = "/" : calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then : calculseul.chiffre5.Text = "/" : calculseul.chiffre6.Text = "/" : calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
            End If

            ' With rows 2 and 3 both absent the total box is also blanked and disabled; if either
            ' row is present it stays active.
            If trd1 = 0 And trh1 = 0 Then : calculseul.total.Text = "/" : calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x", so nombrechiffre = 3 shows "3 x" beside both operands; labels of
            ' absent rows are left as they are.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x" : calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x" : calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x" : calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Branch 2 runs only if no neighbour matched on the left: it looks for one on the right,
        ' so the piece must land about 30 pixels left of it, and that neighbour's g edge must
        ' carry code 2 or 4.
        If trg1 = 0 Then 'on considère là que le triangle voisin à gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                                ' Example: neighbour at Left 200, Top 100 and a drop at Left 176,
                                ' Top 108 give 176 - 170 = 6 and 108 - 100 = 8, both within 10, so
                                ' the piece snaps to Left 170, Top 100.
                                If ((triangle39_5.Top - ctrl.Top <= 10) And (triangle39_5.Top - ctrl.Top >= -10)) And ((triangle39_5.Left - (ctrl.Left - 30) <= 10) And (triangle39_5.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage() : chiffre2g = chiffreg
                                        triangle39_5.Top = ctrl.Top : triangle39_5.Left = ctrl.Left - 30 : triangle39_5.Enabled = False

                                        ' gauche is written only in this branch and is not read
                                        ' anywhere in this handler.
                                        trg2 = 1 : gauche = 1 'triangle détecté : triangle 1 à gauche
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next

            ' Second level for branch 2: a placed triangle exactly 30 pixels left of the snapped
            ' piece touches its left edge, so that triangle's d edge is checked with codes 3 or 4
            ' and its value stored in chiffre3d.
            If trg2 = 1 Then 'nous avons là le second niveau pour le calcul multiple : le triangle 3 de droite pour le triangle 2 de la pile
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If (triangle39_5.Left - 30 = ctrl2.Left) And (triangle39_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Third search, as in branch 1: the triangle exactly 53 pixels below must show code 1
            ' or 4 on its h edge.
            If trg2 = 1 Then 'nous avons là le second niveau pour le calcul multiple : le triangle 4 du haut  pour le triangle 2 de la pile
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                    If (triangle39_5.Top + 53 = ctrl3.Top) And (triangle39_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage() : chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap guard, applied to the position snapped in this branch; when this branch
            ' found nothing, the piece has not moved and the raw drop position is tested again.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling for branch 2 mirrors branch 1 with the sides swapped: row 1 pairs
            ' chiffre2g with the piece's right value chiffre1d, and row 2 pairs chiffre3d with
            ' chiffre1g.
            If trg2 = 1 Then
                Dim calculseul = New calculseul
                calculseul.Show()
                Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g : calculseul.chiffre2.Text = chiffre1d : calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 3 give 7 - 3, while chiffre2g = 2
                    ' gives 3 - 2.
                    If chiffre2g > chiffre1d Then calculseul.chiffre1.Text = chiffre2g : calculseul.chiffre2.Text = chiffre1d Else calculseul.chiffre1.Text = chiffre1d : calculseul.chiffre2.Text = chiffre2g
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then calculseul.chiffre1.Text = chiffre2g : calculseul.chiffre2.Text = chiffre1d Else calculseul.chiffre1.Text = chiffre1d : calculseul.chiffre2.Text = chiffre2g
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then calculseul.chiffre1.Text = chiffre2g : calculseul.chiffre2.Text = chiffre1d Else calculseul.chiffre1.Text = chiffre1d : calculseul.chiffre2.Text = chiffre2g
                    calculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g : calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b : calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then : calculseul.chiffre3.Text = "/" : calculseul.chiffre4.Text = "/" : calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then : calculseul.chiffre5.Text = "/" : calculseul.chiffre6.Text = "/" : calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then : calculseul.total.Text = "/" : calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x" : calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x" : calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x" : calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Branch 3 runs only when neither side matched: it tries a placed triangle below the
        ' piece, so the piece must sit about 53 pixels above it.
        If trg1 = 0 And trg2 = 0 Then 'on considère là que le triangle voisin du haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : couleur_triangle()
                                ' The +53 shifts the target so that a drop at Top = ctrl.Top - 53
                                ' gives zero: with ctrl.Top = 300 and a drop at Top 240, 240 - 300
                                ' + 53 = -7, inside the window, and the piece snaps to Top 247;
                                ' Left must be within 10 of ctrl.Left.
                                If ((triangle39_5.Top - ctrl.Top + 53 <= 10) And (triangle39_5.Top - ctrl.Top + 53 >= -10)) And ((triangle39_5.Left - ctrl.Left <= 10) And (triangle39_5.Left - ctrl.Left >= -10)) Then
                                    ' The neighbour's h edge must carry code 1 or 4; its value
                                    ' becomes chiffre2h, later paired with the piece's bottom
                                    ' value chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage() : chiffre2h = chiffreh
                                        triangle39_5.Top = ctrl.Top - 53 : triangle39_5.Left = ctrl.Left : triangle39_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second level for branch 3 on the left: a triangle exactly 30 pixels left at the same
            ' Top is checked on its d edge with codes 3 or 4.
            If trg3 = 1 Then 'nous avons là le second niveau pour le calcul multiple : le triangle 3 de droite pour le triangle 2 de la pile
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If (triangle39_5.Left - 30 = ctrl2.Left) And (triangle39_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage() : chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' On the right: a triangle exactly 30 pixels right at the same Top is checked on its g
            ' edge with codes 2 or 4, and its value is kept in chiffre3g.
            If trg3 = 1 Then 'nous avons là le second niveau pour le calcul multiple : le triangle 1 de gauche pour le triangle 2 de la pile
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                                    If (triangle39_5.Left + 30 = ctrl3.Left) And (triangle39_5.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage() : chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Overlap guard again, now against the position snapped in branch 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 of this form pairs chiffre2h with chiffre1b; rows 2 and 3 follow the trd3 and
            ' trh3 flags, with the same blanking rules as the other branches.
            If trg3 = 1 Then

                Dim calculseul = New calculseul
                calculseul.Show()
                Timer2.Enabled = True : valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h : calculseul.chiffre2.Text = chiffre1b : calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then calculseul.chiffre1.Text = chiffre2h : calculseul.chiffre2.Text = chiffre1b Else calculseul.chiffre1.Text = chiffre1b : calculseul.chiffre2.Text = chiffre2h
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then calculseul.chiffre1.Text = chiffre2h : calculseul.chiffre2.Text = chiffre1b Else calculseul.chiffre1.Text = chiffre1b : calculseul.chiffre2.Text = chiffre2h
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then calculseul.chiffre1.Text = chiffre2h : calculseul.chiffre2.Text = chiffre1b Else calculseul.chiffre1.Text = chiffre1b : calculseul.chiffre2.Text = chiffre2h
                    calculseul.signe1.Text = ":"
                End If

                ' Row 2 uses chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g : calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then calculseul.chiffre3.Text = chiffre3d : calculseul.chiffre4.Text = chiffre1g Else calculseul.chiffre3.Text = chiffre1g : calculseul.chiffre4.Text = chiffre3d
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b : calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then calculseul.chiffre5.Text = chiffre4h : calculseul.chiffre6.Text = chiffre1b Else calculseul.chiffre5.Text = chiffre1b : calculseul.chiffre6.Text = chiffre4h
                        calculseul.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then : calculseul.chiffre3.Text = "/" : calculseul.chiffre4.Text = "/" : calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then : calculseul.chiffre5.Text = "/" : calculseul.chiffre6.Text = "/" : calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then : calculseul.total.Text = "/" : calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x" : calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x" : calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x" : calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' compteurtriangle goes up once per accepted drop, whichever branch matched, and is shown
        ' in compteur; a drop refused by an early Exit Sub never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'on ajoute 1 au compteur des triangles en relation cass comme ça si un nouveau triangle les joints

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No neighbour in any branch: the piece goes back to triangle39_2's position. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_5.Top = triangle39_2.Top
            triangle39_5.Left = triangle39_2.Left
        End If

    End Sub

End Class
