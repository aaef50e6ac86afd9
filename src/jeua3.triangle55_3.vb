' Handles the release of the draggable piece triangle55_3: it tries to lock the piece against an
' already placed, disabled piece on Panel1, checks the colour codes of the edges it now touches,
' and on success opens a calculseul window with one to three arithmetic pairs. Three attempts run
' in order (right of a placed piece, left of one, above one), each only if no earlier one snapped.
' Neighbours are found by building names like triangle12_4 and scanning Panel1.Controls, and keys
' like coul12_4d pass through the shared fields couleur1 and chiffre to couleur_triangle and
' chiffrage. Any rejection moves the piece onto triangle55_2's position and exits.
Option Explicit On
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when a mouse button is released over triangle55_3; e.button decides between swapping
    ''' the piece and running the placement checks below.
    ''' </summary>
    Private Sub triangle55_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_3.MouseUpEvent


        ' Button 2 is the right mouse button. It hides this piece and shows triangle55_4 in its
        ' place, and the drop checks below do not run for triangle55_3.
        If e.button = 2 Then
            triangle55_3.Visible = False
            triangle55_4.Visible = True
            ' BringToFront draws triangle55_4 above any sibling controls that overlap it at that
            ' spot.
            triangle55_4.BringToFront()
            Exit Sub

        End If

        ' Button 1 is the left button and is the only one that clears _mouseDown; any other button
        ' that is not the right one still runs the drop checks below with _mouseDown left as it
        ' was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Each attempt has three flags: trg for whether the piece snapped, trd for its second
        ' neighbour check and trh for its neighbour below. They are reset on every release because
        ' later sections read them to choose which attempt runs and which rows of the window get
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers. chiffre1g is paired with a neighbour's d number,
        ' chiffre1d with a g number and chiffre1b with an h number. For example, a piece snapped
        ' right of a neighbour whose d number is 3, with operation 1, shows 3 + 5 in row one.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        'si pas de soluce & si proche : on teste chaque triangle 

        For a = 1 To 61
            'tr1_0
            For b = 2 To 6 Step 2
                ' Only the even variants _2, _4 and _6 of pieces 1 to 61 are tried as anchors, 183
                ' names in all, and each name is matched by a full scan of Panel1.Controls. The
                ' odd variants, including triangle55_3 itself, are handled by the overlap check
                ' further down.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The height test keeps
                        ' anchors higher than one triangle1_1 height above socle1's top: with
                        ' socle1.Top 500 and a height of 53, only anchors with Top below 447
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The trailing letter picks which edge's
                            ' code is looked up, and couleur is read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'cadenas à droite
                            If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left + 30) <= 10 And triangle55_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' The tolerance test above compares the drop point with the spot
                                ' 30 pixels right of the anchor. With the anchor at Left 100, Top
                                ' 200 and the piece at Left 135, Top 195, the offsets are 5 and
                                ' -5, both within 10, so the piece is accepted. Only codes 2 and 4
                                ' let it lock on this edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same key through chiffre, and its
                                    ' chiffred result is copied into chiffre2d before the next
                                    ' lookup reuses the shared fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact position that the later neighbour
                                    ' checks compare against by equality. Disabling the piece
                                    ' marks it as placed in the same sense used for anchors here.
                                    triangle55_3.Top = ctrl.Top
                                    triangle55_3.Left = ctrl.Left + 30
                                    triangle55_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong code moves the piece onto triangle55_2's position
                                    ' and ends the handler, so no window opens and the counter
                                    ' does not grow. On success the scan is not left early, so
                                    ' later anchors are still tested.
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'tr1_2
        If trg1 = 1 Then
            ' With the piece now at an exact position, a neighbour counts only if it sits exactly
            ' 30 pixels to the right on the same row. No tolerance applies, so this check depends
            ' on the snap above.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                'cadenas à gauche
                                If triangle55_3.Left + 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                    ' Every code from 1 to 4 is accepted on this edge, so only
                                    ' other code values send the piece back; the chiffreg result
                                    ' becomes the first number of row two.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap undoes it: the piece moves
                                        ' back onto triangle55_2 and is enabled again, so it no
                                        ' longer counts as placed.
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        'tr1_4

        If trg1 = 1 Then
            ' Third check of this attempt: a placed piece directly below, at the same Left and
            ' exactly 53 pixels lower, must have code 3 or 4 on its h edge. Its number goes to
            ' chiffre4h for row three.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Both coordinates are tested for equality, so the lower neighbour
                                ' must sit exactly 53 pixels below the snapped position, not
                                ' merely close to it.
                                If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs on every release whatever trg1 is. It searches the odd variants
        ' _1, _3 and _5, and a placed one at exactly the piece's position sends the piece back.
        ' The name test excludes triangle55_3, which is in this set and, once snapped and
        ' disabled, would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                ' Exiting here skips the window and the counter even when the
                                ' piece snapped and its neighbours matched.
                                triangle55_3.Enabled = True
                                triangle55_3.Top = triangle55_2.Top
                                triangle55_3.Left = triangle55_2.Left
                                triangle55_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'si soluce
        If trg1 = 1 Then
            ' The window is shown first and its labels are filled afterwards. Row one always holds
            ' the snapped pair, here the anchor's d number and chiffre1g.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation chooses the sign written to signe1: 1 is +, 2 is -, 3 is x and 4 is :. Any
            ' other value writes nothing to row one.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first: with chiffre2d 3 and
                ' chiffre1g 5 the row reads 5 - 3. Equal values take the Else branch, which gives
                ' the same text either way.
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

                ' Randomize reseeds from the system timer, and Rnd returns a value from 0 up to
                ' but not including 1. So Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and the
                ' order of the factors is a coin toss.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"

            End If
            ' Row two is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with chiffre1d under the same operation rules as row one.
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
                    ' Each row draws its own coin toss, so rows one and two may show their factors
                    ' in opposite orders.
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

            ' Row three pairs the lower neighbour's h number with chiffre1b, again with the larger
            ' first for operations 2 and 4.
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
            ' A row with no matched neighbour shows slashes and has its result box disabled. total
            ' is disabled only when both extra rows are empty, leaving row one's result box as the
            ' only one enabled.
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

            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, nombrechiffre followed by " x" goes into the two m labels
            ' of each filled row. m1 and m2 are set whenever the window opens, the others only for
            ' matched rows.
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

        '######GAUCHE
        'trg1_0
        If trg1 = 0 Then
            ' The second attempt runs only when the first did not snap. The piece locks to the
            ' left of a placed anchor, at its Left minus 30 with the same 10-pixel tolerance, and
            ' the anchor's g code is checked.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'cadenas à gauche
                                If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left - 30) <= 10 And triangle55_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Example: with the anchor at Left 100, Top 200 and the piece
                                    ' dropped at Left 62, Top 204, the offsets are -8 and 4, so
                                    ' the piece snaps to Left 70, Top 200. Any code from 1 to 4 is
                                    ' accepted here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_3.Top = ctrl.Top
                                        triangle55_3.Left = ctrl.Left - 30
                                        triangle55_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and the handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            'tr2_2
            If trg2 = 1 Then
                ' The neighbour further left, exactly 30 pixels before the snapped piece on the
                ' same row, must have code 2 or 4 on its d edge. Its number becomes chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'cadenas à droite
                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'tr2_4
            If trg2 = 1 Then
                ' A placed piece exactly 53 pixels below must again have code 3 or 4 on its h
                ' edge, filling chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in the first attempt. It runs whenever the first
            ' attempt did not snap, even if this one did not snap either.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window mirrors the first attempt with the sides swapped. Row one pairs the
            ' anchor's g number with chiffre1d, row two pairs the left neighbour's d number with
            ' chiffre1g, and row three pairs the lower neighbour with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first again: chiffre2g 7 against chiffre1d 1 reads 7 - 1 for
                    ' subtraction and 7 : 1 for division.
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

                    mul = Int(2 * Rnd() + 1)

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

                        mul = Int(2 * Rnd() + 1)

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
                ' Empty rows are handled as in the first attempt, keyed on trd2 and trh2.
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

                ' The multiplier labels follow the first attempt's rule, with m3 to m6 depending
                ' on trd2 and trh2.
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
        '##############MILIEU
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side attempt snapped. The piece locks above
            ' a placed anchor using the anchor's h code, and only 3 or 4 is accepted.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                'cadenas en bas 
                                If triangle55_3.Top - ctrl.Top + 53 <= 10 And triangle55_3.Top - ctrl.Top + 53 >= -10 And triangle55_3.Left - ctrl.Left <= 10 And triangle55_3.Left - ctrl.Left >= -10 Then
                                    ' The tolerance test compares the piece's Top with the
                                    ' anchor's Top minus 53. With the anchor at Top 300, Left 100
                                    ' and the piece at Top 250, Left 106, the offsets are 250 -
                                    ' 300 + 53 = 3 and 6, so the piece snaps to Top 247, Left 100.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle55_3.Top = ctrl.Top - 53
                                        triangle55_3.Left = ctrl.Left
                                        triangle55_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' This attempt checks both side neighbours: first one exactly 30 pixels to the
                ' left through its d code, then one 30 pixels to the right through its g code.
                ' Either match sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    'cadenas à droite
                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle55_3.Left + 30 = ctrl3.Left And triangle55_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap check for the third attempt. Exiting here leaves trg3 set, but
            ' the handler ends before the window and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the lower anchor's h number with chiffre1b, and row two pairs the left
            ' neighbour's d number with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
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

                    mul = Int(2 * Rnd() + 1)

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

                        mul = Int(2 * Rnd() + 1)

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
        ' The counter rises by one for each release that snapped and passed every check, because
        ' each rejection exits before this point. compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A release that snapped nowhere also moves the piece onto triangle55_2's position, and
        ' the piece stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_3.Top = triangle55_2.Top
            triangle55_3.Left = triangle55_2.Left
        End If
    End Sub

End Class
