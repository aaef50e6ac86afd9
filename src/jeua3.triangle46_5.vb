' Handles the release of the draggable piece triangle46_5 on Panel1. It tries to snap the piece
' next to a piece already placed on the board, checks that the touching edges have compatible
' colour codes, and rejects a spot another piece already fills. If the drop is accepted, it opens
' a calculseul form with arithmetic problems built from the numbers on each pair of touching
' edges. Three anchor searches are tried in order: to the right of a placed piece, to its left,
' then above it. The first one that snaps runs its neighbour searches, an overlap check and its
' own form. Edge names go to couleur_triangle through couleur1 and to chiffrage through chiffre,
' and the results come back in couleur and chiffred/chiffreg/chiffreh, so each call must follow
' the assignment that feeds it.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on the piece and ends in one of three ways. The piece either
    ''' goes back to triangle46_2's position, stays snapped and opens one calculseul form, or, on a
    ''' right-click, is swapped for triangle46_6. Only one anchor search can open a form, because
    ''' the second and third searches run only while the flags of the earlier ones are still 0.
    ''' </summary>
    Private Sub triangle46_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_5.MouseUpEvent

        ' At most one of these forms is created per release: f1 after a snap to the right of a
        ' placed piece, f2 after a snap to its left, f3 after a snap above it.
        Dim f1 As calculseul
        Dim f2 As calculseul
        Dim f3 As calculseul
        ' triangle46_6 is shown in place of this piece, and the handler leaves here, so the
        ' placement search below does not run.
        If e.button = 2 Then
            triangle46_5.Visible = False
            triangle46_6.Visible = True
            triangle46_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any other button value except 2 falls through
        ' to the placement search and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 on each release. trgN records that anchor search N snapped the
        ' piece, and trdN and trhN record that the second and third rows of that search's form
        ' have a neighbour. The form filling further down reads only these flags to decide which
        ' rows carry numbers and which get "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's edges. Going by how they are paired below, chiffre1g
        ' belongs to the left edge, chiffre1d to the right edge and chiffre1b to the bottom. Every
        ' problem row pairs one of them with the number read from the touching edge of a placed
        ' piece.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 2

        ' First anchor search: find a placed piece with an even suffix (2, 4 or 6) whose right
        ' side the piece was dropped against. The name is rebuilt for every a and b and compared
        ' with each control in Panel1, so names with no matching control are simply skipped.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a piece already fixed on the board. The Top
                        ' test accepts only anchors above the line socle1.Top minus the height of
                        ' triangle1_1. The neighbour searches further down have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The trailing letter selects the
                            ' edge: d is the anchor's right edge, which this piece's left edge
                            ' touches in this search.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is set just before this call and couleur is read just after
                            ' it, so this call turns the edge name into a colour code. It runs for
                            ' every placed candidate, including ones far from the piece.
                            couleur_triangle 'recherche de la couleur

                            ' Snap window: the piece must be within 10 px on each axis of the slot
                            ' 30 px right of the candidate. Example: with the candidate at Left
                            ' 180, Top 100 and the piece released at Left 215, Top 104, the
                            ' offsets are 215 − 210 = 5 and 104 − 100 = 4. Both are inside
                            ' −10..10, so the piece matches.
                            If (triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left + 30) <= 10 And triangle46_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only colour codes 2 and 4 accept a neighbour on a right edge.
                                ' Any other code returns the piece and ends the handler before any
                                ' form is opened or the counter changes.
                                If couleur = 2 Or couleur = 4 Then

                                    'chiffrage

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads chiffre just as couleur_triangle reads
                                    ' couleur1. Its result for a right edge comes back in chiffred
                                    ' and is kept in chiffre2d for the first row of f1.
                                    chiffrage 'appel du sub chiffrage

                                    chiffre2d = chiffred

                                    ' The piece moves onto the exact slot and is disabled, which
                                    ' marks it as placed for the searches that follow. The loops
                                    ' keep running after a snap. If another candidate also lies
                                    ' within range of the new position, the piece snaps again and
                                    ' that candidate's number replaces chiffre2d.
                                    triangle46_5.Top = ctrl.Top
                                    triangle46_5.Left = ctrl.Left + 30
                                    triangle46_5.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Rejected edge: the piece returns to triangle46_2's position
                                    ' and nothing else in this release runs.
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second edge for f1: a placed piece exactly 30 px to the right of the snapped position,
        ' at the same Top. Exact equality is enough here because the snap set Left and Top to
        ' fixed offsets of the anchor.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Suffix g reads the neighbour's left edge, which touches this
                                ' piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle 'recherche de la couleur

                                If (triangle46_5.Left + 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top) Then

                                    ' A left edge accepts colour codes 1 and 4, just as a right
                                    ' edge accepts 2 and 4. A mismatch undoes the snap: the piece
                                    ' goes back to triangle46_2 and is re-enabled so it can be
                                    ' dragged again.
                                    If couleur = 1 Or couleur = 4 Then

                                        'chiffrage

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage 'appel du sub chiffrage

                                        ' chiffre3g is later paired with chiffre1d, the number on
                                        ' this piece's right edge, in the second row of f1.
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else

                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


        End If

        ' Third edge for f1: a placed piece 53 px lower with the same Left, read on its h edge.
        ' Codes 1 to 4 are all accepted, and any code outside that range rejects the whole drop.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"


                                couleur_triangle 'recherche de la couleur

                                If (triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        'chiffrage

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage 'appel du sub chiffrage

                                        ' chiffre4h is shared: the third rows of f1 and f2 both
                                        ' take their number from it, and each search that finds a
                                        ' lower neighbour overwrites it.
                                        chiffre4h = chiffreh

                                        trh1 = 1


                                    Else

                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


        End If

        ' Overlap check: a placed piece with an odd suffix (1, 3 or 5) at exactly the same Top and
        ' Left means the slot is taken. The piece is then re-enabled, sent back to triangle46_2
        ' and the handler ends, which also skips the counter. The name test excludes triangle46_5
        ' itself, which has an odd suffix and may have just been disabled by the snap. This check
        ' also runs when no anchor was found.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then

                                triangle46_5.Enabled = True
                                triangle46_5.Top = triangle46_2.Top
                                triangle46_5.Left = triangle46_2.Left
                                triangle46_5.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next

        Next

        ' f1 exists only when the first anchor search snapped. Show is called before the labels
        ' are filled, so the form appears first and gets its text during this same handler run.
        If trg1 = 1 Then

            f1 = New calculseul()
            f1.Show()

            ' operation selects the problem type, following the sign each branch writes: 1
            ' addition, 2 subtraction, 3 multiplication, 4 division. Any other value leaves the
            ' first row's labels as the form created them.
            If operation = 1 Then

                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, the larger number by the > test goes first, so the first
                ' operand is never the smaller one. Example: chiffre2d 4 and chiffre1g 6 give "6 -
                ' 4". Equal values fall to the Else branch and show chiffre1g first.
                If chiffre2d > chiffre1g Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd. Since Rnd lies in [0, 1), Int(2 * Rnd() + 1) is 1 or 2.
                ' It only decides which factor is written first, so the product is the same either
                ' way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g

                Else

                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = ":"

            End If

            ' Second row of f1, filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-edge number chiffre3g with this piece's right number chiffre1d,
            ' using the same ordering for each operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then

                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre3g 7 and chiffre1d 3 give "7 - 3". With chiffre3g 2, the
                    ' else branch writes "3 - 2".
                    If chiffre3g > chiffre1d Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If

                    f1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d

                    Else

                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If

                    f1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If

                    f1.signe2.Text = ":"

                End If

            End If

            ' Third row of f1: the lower neighbour's number chiffre4h against the bottom number
            ' chiffre1b, with the same ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If

                    f1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    ' The coin toss is drawn again for each row, so each row of one form can have
                    ' its factors in a different order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b

                    Else

                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If

                    f1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If

                    f1.signe3.Text = ":"

                End If

            End If

            ' Rows without a neighbour get "/" in both operands and in the answer box, and the box
            ' is disabled. The form then asks only for results of edges that really touch a placed
            ' piece.
            If trd1 = 0 Then

                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra rows are missing. The first row is
            ' never blanked, because f1 exists only when that row has a number.
            If trd1 = 0 And trh1 = 0 Then

                f1.total.Text = "/"
                f1.total.Enabled = False

            End If
            '################################Mode multiplication
            If chiffremultiple = 1 Then

                ' Multiplication mode: when chiffremultiple is 1, nombrechiffre followed by " x"
                ' is written into the m labels, two per active row. Rows left at "/" get no
                ' prefix.
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second anchor search, tried only when the first one failed. The piece must be near the
        ' slot 30 px left of a placed piece, so that piece's left edge (suffix g) touches this
        ' piece's right edge.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle 'recherche de la couleur

                                ' Same 10 px window as the first search, now around the
                                ' candidate's Left minus 30. Example: candidate at Left 180 and
                                ' piece at Left 145 gives 145 − 150 = −5, which is inside the
                                ' window.
                                If (triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left - 30) <= 10 And triangle46_5.Left - (ctrl.Left - 30) >= -10) Then

                                    ' A left edge accepts codes 1 and 4, and the anchor's number
                                    ' goes to chiffre2g for row one of f2.
                                    If couleur = 1 Or couleur = 4 Then

                                        'chiffrage

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage 'appel du sub chiffrage

                                        chiffre2g = chiffreg

                                        ' The piece is pinned 30 px left of the anchor and
                                        ' disabled as placed, mirroring the first search.
                                        triangle46_5.Top = ctrl.Top
                                        triangle46_5.Left = ctrl.Left - 30
                                        triangle46_5.Enabled = False

                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Second edge for f2: a placed piece exactly 30 px further left, read on its right
            ' edge (d) with codes 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle 'recherche de la couleur

                                    If (triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            'chiffrage

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage 'appel du sub chiffrage

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Third edge for f2 uses the same slot 53 px lower, accepts codes 1 to 4 and
            ' overwrites the shared chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle 'recherche de la couleur

                                    If (triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            'chiffrage

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage 'appel du sub chiffrage

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap check as after the first search, now against the position set by the
            ' second search. An exit here happens before f2 is created.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then

                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' f2 mirrors f1 with the sides swapped. Row one pairs the anchor's left number
            ' chiffre2g with this piece's right number chiffre1d, and row two pairs the far-left
            ' neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then

                f2 = New calculseul()
                f2.Show()

                If operation = 1 Then

                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2g 5 and chiffre1d 3 give "5 - 3". If chiffre2g were 3 as
                    ' well, the Else branch would write chiffre1d first, with the same text.
                    If chiffre2g > chiffre1d Then

                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g


                    End If

                    f2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d


                    Else

                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g

                    End If

                    f2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = ":"

                End If

                ' Row two of f2 is filled only when a piece was found at the exact slot 30 px to
                ' the left.
                If trd2 = 1 Then

                    If operation = 1 Then

                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g

                        Else

                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d

                        End If

                        f2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d

                        End If

                        f2.signe2.Text = ":"

                    End If

                End If

                ' Row three of f2 takes chiffre4h, which only the lower-neighbour search of this
                ' same release has written.
                If trh2 = 1 Then

                    If operation = 1 Then

                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                        f2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h

                        End If

                        f2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b

                        Else

                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h

                        End If

                        f2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h

                        End If

                        f2.signe3.Text = ":"

                    End If

                End If

                ' Rows of f2 without a neighbour are marked with "/" and their answer boxes
                ' disabled, as for f1.
                If trd2 = 0 Then

                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    f2.total.Text = "/"
                    f2.total.Enabled = False

                End If
                '################################Mode multiplication
                If chiffremultiple = 1 Then

                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' Third anchor search, only when neither side search snapped. The piece must lie about 53
        ' px above a placed piece with the same Left, within 10 px on each axis. Example:
        ' candidate at Top 300, Left 120 and piece released at Top 250, Left 118 gives 250 − 300 +
        ' 53 = 3 and 118 − 120 = −2, so the piece snaps to Top 247, Left 120.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Suffix h selects the candidate's h edge, where any code from 1
                                ' to 4 is accepted. Its number goes to chiffre2h for row one of
                                ' f3.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle 'recherche de la couleur

                                If (triangle46_5.Top - ctrl.Top + 53 <= 10 And triangle46_5.Top - ctrl.Top + 53 >= -10 And triangle46_5.Left - ctrl.Left <= 10 And triangle46_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        'chiffrage

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage 'appel du sub chiffrage

                                        chiffre2h = chiffreh

                                        triangle46_5.Top = ctrl.Top - 53
                                        triangle46_5.Left = ctrl.Left
                                        triangle46_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Side neighbour on the left: a placed piece exactly 30 px to the left, read on its d
            ' edge with codes 2 or 4. Its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle 'recherche de la couleur

                                    If (triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            'chiffrage

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage 'appel du sub chiffrage

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Side neighbour on the right: a placed piece exactly 30 px to the right, read on its
            ' g edge with codes 1 or 4. Its number goes to chiffre3g, and it sets the same trd3
            ' flag as the left-hand search.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle 'recherche de la couleur

                                    If (triangle46_5.Left + 30 = ctrl3.Left And triangle46_5.Top = ctrl3.Top) Then

                                        If couleur = 1 Or couleur = 4 Then

                                            'chiffrage

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage 'appel du sub chiffrage

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap check for the position set by the third search. Exiting here leaves f3
            ' uncreated and the counter unchanged.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then

                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' Row one of f3 pairs the lower anchor's number chiffre2h with this piece's bottom
            ' number chiffre1b.
            If trg3 = 1 Then

                f3 = New calculseul()
                f3.Show()

                If operation = 1 Then

                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                    f3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h

                    End If

                    f3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b

                    Else

                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h

                    End If

                    f3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If

                    f3.signe1.Text = ":"


                End If

                ' Row two of f3 runs whenever trd3 is 1 and writes chiffre3d against chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then

                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g

                        Else

                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d

                        End If

                        f3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d

                        End If

                        f3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                        f3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h

                        End If

                        f3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b

                        Else

                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h

                        End If

                        f3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h

                        End If

                        f3.signe3.Text = ":"

                    End If

                End If

                ' As for f1 and f2, rows whose flag is 0 are blanked with "/" and their answer
                ' boxes disabled.
                If trd3 = 0 Then

                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False

                End If

                ' The total box of f3 is disabled only when both of its extra rows are blank.
                If trd3 = 0 And trh3 = 0 Then

                    f3.total.Text = "/"
                    f3.total.Enabled = False

                End If
                '################################Mode multiplication
                If chiffremultiple = 1 Then

                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' A successful snap counts one placed piece, and the new count is shown in compteur. Every
        ' rejection above exits before this point, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

        ' No anchor was found, so the piece returns to triangle46_2's position. Its Enabled state
        ' is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle46_5.Top = triangle46_2.Top
            triangle46_5.Left = triangle46_2.Left

        End If


    End Sub
End Class
