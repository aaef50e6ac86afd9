' Handles the release of the draggable piece triangle28_3 on Panel1: it tries to attach the piece
' beside or above a piece already placed, checks that the touching sides match, and then opens a
' calculseul form with one arithmetic pair for each touching side. Three attempts run in order: to
' the right of a placed piece (trg1), to its left (trg2) and above it (trg3), and each later
' attempt runs only when the earlier ones found no anchor. Each attempt first snaps to an anchor
' within 10 pixels, then looks for further exact neighbours, then rejects an exact overlap with a
' placed piece whose name ends in _1, _3 or _5. Colours and side values come from
' couleur_triangle() and chiffrage(), driven through the shared fields couleur1 and chiffre and
' read back through couleur and chiffred, chiffreg or chiffreh. A rejected or unanchored piece is
' moved back to triangle28_2's position, and a placed one adds one to compteurtriangle.
Imports System.Runtime.InteropServices


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle28_3 and judges placement from where the piece sits
    ''' at that moment. A piece counts as placed when it is disabled, so a successful snap sets
    ''' Enabled to False, and the neighbour and overlap rejections set it back to True.
    ''' </summary>
    Private Sub triangle28_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_3.MouseUpEvent

        ' A right release hides this piece and brings triangle28_4 to the front. The rest of the
        ' handler does not run for triangle28_3 afterwards.
        If e.button = 2 Then
            triangle28_3.Visible = False
            triangle28_4.Visible = True
            triangle28_4.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown; a middle release or any other button value leaves
        ' it unchanged and still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Each attempt owns one trio of flags: trgN marks the anchor found, trdN a side neighbour
        ' and trhN a neighbour below. Clearing all nine here keeps the results of an earlier
        ' release out of this one.
        trg1 = 0 : trd1 = 0 : trh1 = 0

        trg2 = 0 : trd2 = 0 : trh2 = 0

        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the fixed side values of this piece. The form-filling blocks below pair
        ' chiffre1g with whatever touches its left edge, chiffre1d with its right edge and
        ' chiffre1b with the piece underneath.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1b = 1

        ' Walks the names triangle1_2 to triangle61_6 with an even second index, 183 names in all,
        ' and compares each one with every control in Panel1. A name with no matching control is
        ' simply skipped.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as anchors, and only when their top lies more
                        ' than one triangle1_1 height above socle1's top. For example, with
                        ' socle1.Top at 500 and a height of 53, a piece at Top 447 is ignored
                        ' while one at 446 qualifies.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d; the length of 12 only caps how
                            ' much is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested after this call, and couleur1 must be set before
                            ' it. couleur_triangle() therefore runs for every disabled candidate,
                            ' before that candidate's position is even checked.
                            couleur_triangle()

                            ' Accepts the drop when this piece lies within 10 pixels, in both
                            ' directions, of the spot 30 pixels right of the anchor. With the
                            ' anchor at Left 100, Top 200, a drop at Left 138, Top 195 passes
                            ' because 138 - 130 = 8 and 195 - 200 = -5, while a drop at Left 141
                            ' fails.
                            If (triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10) And (triangle28_3.Left - (ctrl.Left + 30) <= 10 And triangle28_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this edge a colour of 1 or 4 fits; any other colour sends the
                                ' piece back.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage() works from the key in chiffre, and chiffred is
                                    ' read straight after it, so these steps must keep this order.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snaps to the exact spot and disables the piece. This marks
                                    ' it as placed and lets the exact-equality tests of the next
                                    ' loops find its neighbours.
                                    triangle28_3.Top = ctrl.Top
                                    triangle28_3.Left = ctrl.Left + 30
                                    triangle28_3.Enabled = False

                                    ' The loop keeps going after a match. Another anchor within
                                    ' tolerance later in the name order can snap the piece again
                                    ' or send it back.
                                    trg1 = 1

                                Else

                                    ' Reached only when the piece is within tolerance of an anchor
                                    ' whose colour does not fit. The piece returns to
                                    ' triangle28_2's position and nothing else in this handler
                                    ' runs, so no form opens and the counter stays unchanged.
                                    triangle28_3.Top = triangle28_2.Top
                                    triangle28_3.Left = triangle28_2.Left


                                    Exit Sub

                                End If
                            End If


                        End If

                    End If
                Next

            Next b

        Next a

        ' With an anchor found, looks for a placed piece touching this piece's right edge. Unlike
        ' the anchor search, this one has no height limit and needs an exact match, since the
        ' piece is already snapped.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' The neighbour's left side meets this piece's right edge, so its
                                ' key is built with suffix g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' The neighbour must be exactly 30 pixels to the right on the same
                                ' Top. For this piece at Left 130, Top 200, only a neighbour at
                                ' Left 160, Top 200 matches.
                                If (triangle28_3.Left + 30 = ctrl2.Left) And triangle28_3.Top = ctrl2.Top Then

                                    ' Colours 2 and 4 fit on this edge. chiffre3g is later paired
                                    ' with chiffre1d in row two.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A mismatched neighbour undoes the snap: the piece goes
                                        ' back and is enabled again so it can be dragged anew, and
                                        ' the form is never shown.
                                        triangle28_3.Top = triangle28_2.Top
                                        triangle28_3.Left = triangle28_2.Left

                                        triangle28_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next d

            Next c

        End If

        ' Runs the same search for a piece directly underneath, whose h-side value meets this
        ' piece's chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Directly below means a Top exactly 53 pixels greater with the
                                ' same Left: this piece at Top 200 pairs only with a piece at Top
                                ' 253.
                                If (triangle28_3.Top + 53 = ctrl3.Top) And triangle28_3.Left = ctrl3.Left Then


                                    ' Colours 3 and 4 fit on this edge. chiffre4h is shared by all
                                    ' three attempts and feeds row three.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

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

                Next g

            Next f

        End If

        ' Overlap check over the odd-indexed names triangle1_1 to triangle61_5: landing exactly on
        ' a placed piece rejects the drop. This check runs whether or not an anchor was found, and
        ' it runs before the form is built.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test keeps this piece, itself disabled after a snap and
                            ' carrying the odd index 3, from matching its own position.
                            If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then


                                ' A rejection here also discards any flags already set, because
                                ' the exit comes before the form and the counter.
                                triangle28_3.Enabled = True

                                triangle28_3.Top = triangle28_2.Top
                                triangle28_3.Left = triangle28_2.Left

                                triangle28_3.Enabled = True
                                Exit Sub

                            End If


                        End If


                    End If

                Next

            Next i

        Next h


        ' Builds the summary form for a right-side placement. Row one always exists; rows two and
        ' three are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then


            ' A new calculseul is created and shown on every accepted drop, and its boxes are
            ' filled only after it is shown.
            Dim myform As New calculseul()

            myform.Show()

            ' operation selects the sign written for every row: 1 gives +, 2 gives -, 3 gives x
            ' and 4 gives :. Any other value writes no numbers or sign into the row.
            If operation = 1 Then
                myform.chiffre1.Text = chiffre2d
                myform.chiffre2.Text = chiffre1g
                myform.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d at 5 against
                ' chiffre1g's 8, the else branch runs and the row reads 8 - 5; equal values also
                ' take the else branch, which yields the same row.
                If chiffre2d > chiffre1g Then
                    myform.chiffre1.Text = chiffre2d
                    myform.chiffre2.Text = chiffre1g
                Else
                    myform.chiffre1.Text = chiffre1g
                    myform.chiffre2.Text = chiffre2d
                End If
                myform.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 with even odds. Rnd
                ' at 0.7 gives Int(2.4) = 2, which puts chiffre1g first. Randomize reseeds from
                ' the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    myform.chiffre1.Text = chiffre2d
                    myform.chiffre2.Text = chiffre1g
                Else
                    myform.chiffre1.Text = chiffre1g
                    myform.chiffre2.Text = chiffre2d
                End If
                myform.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, larger value first, so the row
                ' never shows a smaller number divided by a larger one.
                If chiffre2d > chiffre1g Then
                    myform.chiffre1.Text = chiffre2d
                    myform.chiffre2.Text = chiffre1g
                Else
                    myform.chiffre1.Text = chiffre1g
                    myform.chiffre2.Text = chiffre2d
                End If
                myform.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same ordering rule for each operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    myform.chiffre3.Text = chiffre3g
                    myform.chiffre4.Text = chiffre1d
                    myform.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        myform.chiffre3.Text = chiffre3g
                        myform.chiffre4.Text = chiffre1d
                    Else
                        myform.chiffre3.Text = chiffre1d
                        myform.chiffre4.Text = chiffre3g
                    End If
                    myform.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        myform.chiffre3.Text = chiffre3g
                        myform.chiffre4.Text = chiffre1d
                    Else
                        myform.chiffre3.Text = chiffre1d
                        myform.chiffre4.Text = chiffre3g
                    End If
                    myform.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        myform.chiffre3.Text = chiffre3g
                        myform.chiffre4.Text = chiffre1d
                    Else
                        myform.chiffre3.Text = chiffre1d
                        myform.chiffre4.Text = chiffre3g
                    End If
                    myform.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    myform.chiffre5.Text = chiffre4h
                    myform.chiffre6.Text = chiffre1b
                    myform.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        myform.chiffre5.Text = chiffre4h
                        myform.chiffre6.Text = chiffre1b
                    Else
                        myform.chiffre5.Text = chiffre1b
                        myform.chiffre6.Text = chiffre4h
                    End If
                    myform.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        myform.chiffre5.Text = chiffre4h
                        myform.chiffre6.Text = chiffre1b
                    Else
                        myform.chiffre5.Text = chiffre1b
                        myform.chiffre6.Text = chiffre4h
                    End If
                    myform.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        myform.chiffre5.Text = chiffre4h
                        myform.chiffre6.Text = chiffre1b
                    Else
                        myform.chiffre5.Text = chiffre1b
                        myform.chiffre6.Text = chiffre4h
                    End If
                    myform.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour is shown as slashes, and its result box is disabled.
            If trd1 = 0 Then
                myform.chiffre3.Text = "/"
                myform.chiffre4.Text = "/"
                myform.resultat2.Text = "/"
                myform.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                myform.chiffre5.Text = "/"
                myform.chiffre6.Text = "/"
                myform.resultat3.Text = "/"
                myform.resultat3.Enabled = False
            End If

            ' When only row one is present, the total box is disabled as well; if either extra row
            ' exists, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                myform.total.Text = "/"
                myform.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a row in use reads nombrechiffre
            ' followed by " x". Labels of missing rows are left untouched.
            If chiffremultiple = 1 Then
                myform.m1.Text = nombrechiffre & " x"
                myform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    myform.m3.Text = nombrechiffre & " x"
                    myform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    myform.m5.Text = nombrechiffre & " x"
                    myform.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' The second attempt runs only when no right-side anchor was found. It tries the piece 30
        ' pixels to the left of a placed piece, so the roles of the left and right edges swap.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The anchor's left side now meets this piece's right edge, so the
                                ' key uses suffix g, and chiffre2g is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Tolerance test against the spot 30 pixels left of the anchor:
                                ' with the anchor at Left 100, a drop at Left 62 passes, since 62
                                ' - 70 = -8.
                                If (triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10) And (triangle28_3.Left - (ctrl.Left - 30) <= 10 And triangle28_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle28_3.Top = ctrl.Top
                                        triangle28_3.Left = ctrl.Left - 30
                                        triangle28_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler
                                        ' neither reads it nor clears it.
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

                Next b

            Next a

            ' Looks for a placed piece touching this piece's left edge, exactly 30 pixels further
            ' left on the same Top; its d-side value becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If (triangle28_3.Left - 30 = ctrl2.Left) And triangle28_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            ' As in the right-side attempt, a mismatched neighbour
                                            ' re-enables the piece and returns it to
                                            ' triangle28_2's spot.
                                            triangle28_3.Top = triangle28_2.Top
                                            triangle28_3.Left = triangle28_2.Left

                                            triangle28_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next d

                Next c

            End If

            ' The piece underneath is checked exactly as in the first attempt, reusing chiffre4h
            ' with this attempt's trh2 flag.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If (triangle28_3.Top + 53 = ctrl3.Top) And triangle28_3.Left = ctrl3.Left Then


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

                    Next g

                Next f

            End If

            ' Applies the same overlap rejection to the left-side placement, after all neighbours
            ' are gathered.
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

                Next i

            Next h

            ' Fills the form for a left-side placement. Compared with the first attempt, row one
            ' pairs chiffre2g with chiffre1d and row two pairs chiffre3d with chiffre1g, while row
            ' three is unchanged.
            If trg2 = 1 Then

                Dim myform As New calculseul()

                myform.Show()

                If operation = 1 Then
                    myform.chiffre1.Text = chiffre2g
                    myform.chiffre2.Text = chiffre1d
                    myform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Ordering example: chiffre2g at 9 against chiffre1d's 7 gives 9 - 7, while
                    ' chiffre2g at 4 gives 7 - 4.
                    If chiffre2g > chiffre1d Then
                        myform.chiffre1.Text = chiffre2g
                        myform.chiffre2.Text = chiffre1d
                    Else
                        myform.chiffre1.Text = chiffre1d
                        myform.chiffre2.Text = chiffre2g
                    End If
                    myform.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        myform.chiffre1.Text = chiffre2g
                        myform.chiffre2.Text = chiffre1d
                    Else
                        myform.chiffre1.Text = chiffre1d
                        myform.chiffre2.Text = chiffre2g
                    End If
                    myform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        myform.chiffre1.Text = chiffre2g
                        myform.chiffre2.Text = chiffre1d
                    Else
                        myform.chiffre1.Text = chiffre1d
                        myform.chiffre2.Text = chiffre2g
                    End If
                    myform.signe1.Text = ":"
                End If

                ' Row two is filled only when a left neighbour set trd2; otherwise the slash block
                ' below fills it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        myform.chiffre3.Text = chiffre3d
                        myform.chiffre4.Text = chiffre1g
                        myform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        myform.chiffre5.Text = chiffre4h
                        myform.chiffre6.Text = chiffre1b
                        myform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour are blanked with slashes, exactly as in the first
                ' attempt.
                If trd2 = 0 Then
                    myform.chiffre3.Text = "/"
                    myform.chiffre4.Text = "/"
                    myform.resultat2.Text = "/"
                    myform.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    myform.chiffre5.Text = "/"
                    myform.chiffre6.Text = "/"
                    myform.resultat3.Text = "/"
                    myform.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    myform.total.Text = "/"
                    myform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    myform.m1.Text = nombrechiffre & " x"
                    myform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        myform.m3.Text = nombrechiffre & " x"
                        myform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        myform.m5.Text = nombrechiffre & " x"
                        myform.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' The third attempt runs only when neither side anchor was found. It tries the piece
        ' directly above a placed piece, so its bottom meets the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The key uses suffix h because the anchor's top side is the one
                                ' touched.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Adding 53 measures the distance to the spot one row above the
                                ' anchor. With the anchor at Top 300, a drop at Top 250 gives 250
                                ' - 300 + 53 = 3, which is inside the 10-pixel window, and the
                                ' Left values must also agree within 10.
                                If (triangle28_3.Top - ctrl.Top + 53 <= 10 And triangle28_3.Top - ctrl.Top + 53 >= -10) And (triangle28_3.Left - ctrl.Left <= 10 And triangle28_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' Snaps one row up, 53 pixels above the anchor with the
                                        ' same Left.
                                        triangle28_3.Top = (ctrl.Top - 53)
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

                Next b

            Next a

            ' Left neighbour search at exactly Left - 30; a fitting colour stores its d-side value
            ' in chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If (triangle28_3.Left - 30 = ctrl2.Left) And triangle28_3.Top = ctrl2.Top Then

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

                    Next d

                Next c

            End If

            ' Right neighbour search at exactly Left + 30, where colours 2 and 4 fit; a match sets
            ' trd3.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If (triangle28_3.Left + 30 = ctrl3.Left) And triangle28_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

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

                    Next g

                Next f

            End If

            ' Overlap rejection for the placement above an anchor.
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

                Next i

            Next h

            ' Fills the form for a placement above an anchor: row one pairs the anchor's chiffre2h
            ' with this piece's chiffre1b, and row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim myform As New calculseul()

                myform.Show()

                If operation = 1 Then
                    myform.chiffre1.Text = chiffre2h
                    myform.chiffre2.Text = chiffre1b
                    myform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        myform.chiffre1.Text = chiffre2h
                        myform.chiffre2.Text = chiffre1b
                    Else
                        myform.chiffre1.Text = chiffre1b
                        myform.chiffre2.Text = chiffre2h
                    End If
                    myform.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        myform.chiffre1.Text = chiffre2h
                        myform.chiffre2.Text = chiffre1b
                    Else
                        myform.chiffre1.Text = chiffre1b
                        myform.chiffre2.Text = chiffre2h
                    End If
                    myform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        myform.chiffre1.Text = chiffre2h
                        myform.chiffre2.Text = chiffre1b
                    Else
                        myform.chiffre1.Text = chiffre1b
                        myform.chiffre2.Text = chiffre2h
                    End If
                    myform.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        myform.chiffre3.Text = chiffre3d
                        myform.chiffre4.Text = chiffre1g
                        myform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            myform.chiffre3.Text = chiffre3d
                            myform.chiffre4.Text = chiffre1g
                        Else
                            myform.chiffre3.Text = chiffre1g
                            myform.chiffre4.Text = chiffre3d
                        End If
                        myform.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        myform.chiffre5.Text = chiffre4h
                        myform.chiffre6.Text = chiffre1b
                        myform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            myform.chiffre5.Text = chiffre4h
                            myform.chiffre6.Text = chiffre1b
                        Else
                            myform.chiffre5.Text = chiffre1b
                            myform.chiffre6.Text = chiffre4h
                        End If
                        myform.signe3.Text = ":"
                    End If
                End If

                ' Blanks rows without a neighbour, as the other attempts do.
                If trd3 = 0 Then
                    myform.chiffre3.Text = "/"
                    myform.chiffre4.Text = "/"
                    myform.resultat2.Text = "/"
                    myform.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    myform.chiffre5.Text = "/"
                    myform.chiffre6.Text = "/"
                    myform.resultat3.Text = "/"
                    myform.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    myform.total.Text = "/"
                    myform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    myform.m1.Text = nombrechiffre & " x"
                    myform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        myform.m3.Text = nombrechiffre & " x"
                        myform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        myform.m5.Text = nombrechiffre & " x"
                        myform.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' At most one trgN can be 1, because each attempt runs only when the earlier ones failed.
        ' An accepted drop therefore adds exactly one to compteurtriangle, which is then shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor within tolerance at all, the piece goes back to triangle28_2's position.
        ' Enabled is not changed here, since no snap disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle28_3.Top = triangle28_2.Top
            triangle28_3.Left = triangle28_2.Left

        End If


    End Sub

End Class
