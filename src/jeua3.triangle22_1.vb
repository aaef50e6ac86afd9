' Handles a drop of a puzzle piece on the jeua3 form, where the pieces are controls inside Panel1
' that the code finds by name: "triangle", then a row number, an underscore and a suffix. On
' release the handler tries up to three snap tests in a fixed order: anchor to the left, anchor to
' the right, then anchor below. Each later test runs only when the earlier ones locked nothing.
' After a snap it looks for locked pieces touching the piece's other edges, and rejects the drop
' if an edge colour does not fit or the spot is already taken. Otherwise it opens a new calculseul
' form with one arithmetic exercise per touching edge. Shared form fields carry the state
' (operation, couleur, chiffre, the chiffre2x/3x/4x values, compteurtriangle, gauche), and
' couleur_triangle and chiffrage must run right after couleur1 or chiffre is set, because their
' results are read at once.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the draggable triangle22_1 piece. A right click swaps it for
    ''' triangle22_2. Otherwise the drop is tested three ways, in this order: beside a locked piece
    ''' on its right side, beside one on its left side, then above one. The first test that fits
    ''' locks the piece, opens a calculseul window with one exercise per touching edge, and adds one
    ''' to the placed-piece counter. Any rejected drop sends the piece back to triangle22_2's
    ''' position, which serves as its home.
    ''' </summary>
    Private Sub triangle22_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_1.MouseUpEvent
        ' One calculseul variable per branch. The branches exclude each other through the trg1 and
        ' trg2 flags, so at most one window opens per release.
        Dim calculjeu4_1, calculjeu4_2, calculjeu4_3 As calculseul
        ' In this event's button codes, 1 is the left button and 2 the right. A right click only
        ' swaps which piece is visible and leaves position and lock state alone. triangle22_2 is
        ' raised so it is the piece drawn on top.
        If e.button = 2 Then
            triangle22_1.Visible = False
            triangle22_2.Visible = True
            triangle22_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other code except 2 still runs
        ' the placement tests, with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each release starts with all nine placement flags cleared. trgN marks that snap test N
        ' locked the piece, and trdN and trhN mark a second and third touching edge found by that
        ' same test. chiffre1g, chiffre1d and chiffre1b are this piece's own numbers on its left,
        ' right and bottom edges. Each is paired with the number of the neighbour touching that
        ' edge.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0 : chiffre1g = 5 : chiffre1d = 2 : chiffre1b = 6
        ' Candidate anchors are the even-suffixed names triangle1_2 through triangle61_6. For each
        ' name the whole Panel1.Controls collection is scanned, so a name that no control carries
        ' is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked pieces (Enabled False) count as anchors, and only when their
                        ' Top lies above socle1.Top minus one piece height. Pieces whose Top is at
                        ' or below that line are ignored by this snap test.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid$ from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_4" gives "7_4" and couleur1 becomes "coul7_4d". The
                            ' length 12 only caps the tail.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur_triangle must
                            ' leave in couleur the value that belongs to couleur1. Reordering
                            ' these steps breaks the colour check.
                            Call couleur_triangle()
                            ' The snap window is ±10 pixels around the slot 30 pixels right of the
                            ' anchor, at the same height. Example: anchor at Left 100, Top 200,
                            ' drop at Left 137, Top 195. 137 − 130 = 7 and 195 − 200 = −5 both
                            ' fall in range, so the piece snaps to Left 130, Top 200.
                            If (triangle22_1.Top) - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And (triangle22_1.Left) - (ctrl.Left + 30) <= 10 And (triangle22_1.Left) - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 are accepted on the anchor's d edge. Code 4
                                ' also passes the g and h tests further down, so it fits every
                                ' edge.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is set, and chiffred is
                                    ' copied right after the call, so these steps must stay in
                                    ' this order.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping and disabling here locks the piece. Exact
                                    ' coordinates matter, because the neighbour tests below
                                    ' compare positions with = rather than with a window. The scan
                                    ' goes on after a match.
                                    triangle22_1.Top = ctrl.Top
                                    triangle22_1.Left = (ctrl.Left) + 30
                                    triangle22_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near-enough anchor of the wrong colour sends the piece
                                    ' home to triangle22_2's spot and ends the handler at once,
                                    ' without trying the other two snap tests.
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now at exact coordinates, this looks for a locked piece whose Left is
        ' exactly 30 more at the same Top, the slot to the right. No socle condition and no
        ' tolerance apply here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches this piece with its g edge, so
                                ' couleur1 takes the suffix "g".
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is exact equality, not a window. It matches only because
                                ' every snap sets Top and Left from the anchor's own coordinates,
                                ' so pieces locked beside each other sit exactly 30 pixels apart.
                                If triangle22_1.Left + 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
                                    ' A wrong colour on this edge undoes the lock: the piece goes
                                    ' home, and Enabled is set back to True so it can be dragged
                                    ' again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's number in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        triangle22_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A locked piece exactly 53 pixels lower at the same Left touches the bottom edge, and its
        ' h edge must be colour 1 or 4. Example: a piece locked at Top 200, Left 130 matches one
        ' at Top 253, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' 53 is the vertical step between stacked pieces, the same offset
                                ' the third snap test uses to place a piece on top of another.
                                If (triangle22_1.Top) + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        triangle22_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over the odd-suffixed names triangle1_1 through triangle61_5. If any
        ' other locked piece already has exactly this Top and Left, the drop is rejected. It runs
        ' even when nothing snapped, so a drop landing exactly on a locked piece is also sent home
        ' here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself: triangle22_1 is
                            ' in the odd-suffixed set and has just been disabled if it locked.
                            If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                triangle22_1.Enabled = True
                                triangle22_1.Top = triangle22_2.Top
                                triangle22_1.Left = triangle22_2.Left
                                triangle22_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Exercise window for the first snap test. It is shown before its fields are filled, and
        ' rows for edges that touched nothing are blanked further down.
        If trg1 = 1 Then
            ' New creates a fresh window on every successful drop. Windows opened by earlier drops
            ' are not closed by this handler.
            calculjeu4_1 = New calculseul
            calculjeu4_1.Show()
            ' operation picks the arithmetic written into signe1: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Addition keeps the neighbour's number first and the
            ' piece's own second. Any other value leaves the row's operand and sign fields as the
            ' new form has them.
            If operation = 1 Then
                calculjeu4_1.chiffre1.Text = chiffre2d
                calculjeu4_1.chiffre2.Text = chiffre1g
                calculjeu4_1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative. For
                ' example, chiffre2d 3 and chiffre1g 5 give "5 - 3". On equal values the piece's
                ' own number goes first.
                If chiffre2d > chiffre1g Then
                    calculjeu4_1.chiffre1.Text = chiffre2d
                    calculjeu4_1.chiffre2.Text = chiffre1g
                Else
                    calculjeu4_1.chiffre1.Text = chiffre1g
                    calculjeu4_1.chiffre2.Text = chiffre2d
                End If
                calculjeu4_1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with equal odds, and the result only chooses which factor is
                ' written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculjeu4_1.chiffre1.Text = chiffre2d
                    calculjeu4_1.chiffre2.Text = chiffre1g
                Else
                    calculjeu4_1.chiffre1.Text = chiffre1g
                    calculjeu4_1.chiffre2.Text = chiffre2d
                End If
                calculjeu4_1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculjeu4_1.chiffre1.Text = chiffre2d
                    calculjeu4_1.chiffre2.Text = chiffre1g
                Else
                    calculjeu4_1.chiffre1.Text = chiffre1g
                    calculjeu4_1.chiffre2.Text = chiffre2d
                End If
                calculjeu4_1.signe1.Text = ":"
            End If

            ' The second row (chiffre3, chiffre4, signe2) pairs the right-hand neighbour's
            ' chiffre3g with this piece's chiffre1d, under the same per-operation ordering as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculjeu4_1.chiffre3.Text = chiffre3g
                    calculjeu4_1.chiffre4.Text = chiffre1d
                    calculjeu4_1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculjeu4_1.chiffre3.Text = chiffre3g
                        calculjeu4_1.chiffre4.Text = chiffre1d
                    Else
                        calculjeu4_1.chiffre3.Text = chiffre1d
                        calculjeu4_1.chiffre4.Text = chiffre3g
                    End If
                    calculjeu4_1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculjeu4_1.chiffre3.Text = chiffre3g
                        calculjeu4_1.chiffre4.Text = chiffre1d
                    Else
                        calculjeu4_1.chiffre3.Text = chiffre1d
                        calculjeu4_1.chiffre4.Text = chiffre3g
                    End If
                    calculjeu4_1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculjeu4_1.chiffre3.Text = chiffre3g
                        calculjeu4_1.chiffre4.Text = chiffre1d
                    Else
                        calculjeu4_1.chiffre3.Text = chiffre1d
                        calculjeu4_1.chiffre4.Text = chiffre3g
                    End If
                    calculjeu4_1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculjeu4_1.chiffre5.Text = chiffre4h
                    calculjeu4_1.chiffre6.Text = chiffre1b
                    calculjeu4_1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculjeu4_1.chiffre5.Text = chiffre4h
                        calculjeu4_1.chiffre6.Text = chiffre1b
                    Else
                        calculjeu4_1.chiffre5.Text = chiffre1b
                        calculjeu4_1.chiffre6.Text = chiffre4h
                    End If
                    calculjeu4_1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculjeu4_1.chiffre5.Text = chiffre4h
                        calculjeu4_1.chiffre6.Text = chiffre1b
                    Else
                        calculjeu4_1.chiffre5.Text = chiffre1b
                        calculjeu4_1.chiffre6.Text = chiffre4h
                    End If
                    calculjeu4_1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculjeu4_1.chiffre5.Text = chiffre4h
                        calculjeu4_1.chiffre6.Text = chiffre1b
                    Else
                        calculjeu4_1.chiffre5.Text = chiffre1b
                        calculjeu4_1.chiffre6.Text = chiffre4h
                    End If
                    calculjeu4_1.signe3.Text = ":"
                End If
            End If
            ' A row whose edge has no neighbour shows "/" in every field, and its result box is
            ' disabled so no answer is expected there.
            If trd1 = 0 Then
                calculjeu4_1.chiffre3.Text = "/"
                calculjeu4_1.chiffre4.Text = "/"
                calculjeu4_1.resultat2.Text = "/"
                calculjeu4_1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculjeu4_1.chiffre5.Text = "/"
                calculjeu4_1.chiffre6.Text = "/"
                calculjeu4_1.resultat3.Text = "/"
                calculjeu4_1.resultat3.Enabled = False
            End If
            ' With only one exercise the total box is blanked and disabled as well. With two or
            ' three exercises it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculjeu4_1.total.Text = "/"
                calculjeu4_1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". Rows blanked with "/" keep their labels as they were.
            If chiffremultiple = 1 Then
                calculjeu4_1.m1.Text = nombrechiffre & " x"
                calculjeu4_1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculjeu4_1.m3.Text = nombrechiffre & " x"
                    calculjeu4_1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculjeu4_1.m5.Text = nombrechiffre & " x"
                    calculjeu4_1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second snap test, reached only when the first locked nothing. It targets the slot 30
        ' pixels left of an anchor and matches against the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 window, centred on ctrl.Left − 30. Example: anchor
                                ' at Left 100, Top 200, drop at Left 65, Top 204. 65 − 70 = −5 and
                                ' 4 both fit, so the piece snaps to Left 70, Top 200.
                                If (triangle22_1.Top) - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And (triangle22_1.Left) - (ctrl.Left - 30) <= 10 And (triangle22_1.Left) - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_1.Top = ctrl.Top
                                        triangle22_1.Left = (ctrl.Left) - 30
                                        triangle22_1.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the lock came through the left-side
                                        ' test. This handler only ever sets it to 1 and never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap the anchor is on the piece's right, so the extra side neighbour
            ' sought is on the left: a locked piece exactly 30 pixels lower in Left at the same
            ' Top, touching through its d edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle22_1.Left - 30 = ctrl2.Left) And (triangle22_1.Top = ctrl2.Top) Then
                                        ' Colour 2 or 4 is required on the left neighbour's d
                                        ' edge. Anything else undoes the lock and re-enables the
                                        ' piece.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The bottom-neighbour test is identical to the first branch's. It writes the same
            ' chiffre4h field, which only one branch's window reads per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If (triangle22_1.Top) + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check, repeated for the spot this branch may just have moved the
            ' piece to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test again keeps the piece from counting itself as the
                                ' occupant.
                                If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                    triangle22_1.Enabled = True
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the left-side snap. Row 1 pairs the anchor's g-edge number chiffre2g with
            ' the piece's own right-edge number chiffre1d.
            If trg2 = 1 Then
                calculjeu4_2 = New calculseul
                calculjeu4_2.Show()
                If operation = 1 Then
                    calculjeu4_2.chiffre1.Text = chiffre2g
                    calculjeu4_2.chiffre2.Text = chiffre1d
                    calculjeu4_2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculjeu4_2.chiffre1.Text = chiffre2g
                        calculjeu4_2.chiffre2.Text = chiffre1d
                    Else
                        calculjeu4_2.chiffre1.Text = chiffre1d
                        calculjeu4_2.chiffre2.Text = chiffre2g
                    End If
                    calculjeu4_2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculjeu4_2.chiffre1.Text = chiffre2g
                        calculjeu4_2.chiffre2.Text = chiffre1d
                    Else
                        calculjeu4_2.chiffre1.Text = chiffre1d
                        calculjeu4_2.chiffre2.Text = chiffre2g
                    End If
                    calculjeu4_2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculjeu4_2.chiffre1.Text = chiffre2g
                        calculjeu4_2.chiffre2.Text = chiffre1d
                    Else
                        calculjeu4_2.chiffre1.Text = chiffre1d
                        calculjeu4_2.chiffre2.Text = chiffre2g
                    End If
                    calculjeu4_2.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d-edge number chiffre3d with this piece's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculjeu4_2.chiffre3.Text = chiffre3d
                        calculjeu4_2.chiffre4.Text = chiffre1g
                        calculjeu4_2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculjeu4_2.chiffre3.Text = chiffre3d
                            calculjeu4_2.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_2.chiffre3.Text = chiffre1g
                            calculjeu4_2.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculjeu4_2.chiffre3.Text = chiffre3d
                            calculjeu4_2.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_2.chiffre3.Text = chiffre1g
                            calculjeu4_2.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculjeu4_2.chiffre3.Text = chiffre3d
                            calculjeu4_2.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_2.chiffre3.Text = chiffre1g
                            calculjeu4_2.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, exactly as in the
                ' first window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculjeu4_2.chiffre5.Text = chiffre4h
                        calculjeu4_2.chiffre6.Text = chiffre1b
                        calculjeu4_2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculjeu4_2.chiffre5.Text = chiffre4h
                            calculjeu4_2.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_2.chiffre5.Text = chiffre1b
                            calculjeu4_2.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculjeu4_2.chiffre5.Text = chiffre4h
                            calculjeu4_2.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_2.chiffre5.Text = chiffre1b
                            calculjeu4_2.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculjeu4_2.chiffre5.Text = chiffre4h
                            calculjeu4_2.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_2.chiffre5.Text = chiffre1b
                            calculjeu4_2.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_2.signe3.Text = ":"
                    End If
                End If
                ' Same blanking and disabling rules as the first window, driven by this branch's
                ' trd2 and trh2 flags.
                If trd2 = 0 Then
                    calculjeu4_2.chiffre3.Text = "/"
                    calculjeu4_2.chiffre4.Text = "/"
                    calculjeu4_2.resultat2.Text = "/"
                    calculjeu4_2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculjeu4_2.chiffre5.Text = "/"
                    calculjeu4_2.chiffre6.Text = "/"
                    calculjeu4_2.resultat3.Text = "/"
                    calculjeu4_2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculjeu4_2.total.Text = "/"
                    calculjeu4_2.total.Enabled = False
                End If

                ' The operand labels follow the same chiffremultiple rule, again only on rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    calculjeu4_2.m1.Text = nombrechiffre & " x"
                    calculjeu4_2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculjeu4_2.m3.Text = nombrechiffre & " x"
                        calculjeu4_2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculjeu4_2.m5.Text = nombrechiffre & " x"
                        calculjeu4_2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third snap test, tried only when both side tests locked nothing. Here the piece sits on
        ' top of an anchor and is matched through the anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Rearranged, the window is |piece.Top − (ctrl.Top − 53)| ≤ 10 and
                                ' |piece.Left − ctrl.Left| ≤ 10. Example: anchor at Top 300, Left
                                ' 130, drop at Top 250, Left 126. 250 − 300 + 53 = 3 and −4 both
                                ' fit, so the piece locks at Top 247, Left 130.
                                If (triangle22_1.Top) - ctrl.Top + 53 <= 10 And triangle22_1.Top - ctrl.Top + 53 >= -10 And (triangle22_1.Left) - ctrl.Left <= 10 And (triangle22_1.Left) - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece 53 pixels above the anchor at the same
                                        ' Left puts its bottom edge against the anchor's h edge.
                                        triangle22_1.Top = (ctrl.Top) - 53
                                        triangle22_1.Left = (ctrl.Left)
                                        triangle22_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of a piece placed on top are checked on both sides: first the left
            ' (d edge, exactly 30 pixels lower Left), then the right. Both checks set the same
            ' trd3 flag.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' The left neighbour must sit at the exact slot 30 pixels to
                                    ' the left, at the same Top.
                                    If (triangle22_1.Left - 30 = ctrl2.Left) And (triangle22_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour must sit at the exact slot 30 pixels to the right, at the same
            ' Top, with colour 3 or 4 on its g edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle22_1.Left + 30 = ctrl3.Left) And (triangle22_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check, run again for the position set by the top placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                    triangle22_1.Enabled = True
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Window for the top placement. Row 1 pairs the anchor's h-edge number chiffre2h with
            ' this piece's chiffre1b. trh3 is never set anywhere in this handler, so row 3 always
            ' shows "/" in this window.
            If trg3 = 1 Then
                calculjeu4_3 = New calculseul
                calculjeu4_3.Show()
                If operation = 1 Then
                    calculjeu4_3.chiffre1.Text = chiffre2h
                    calculjeu4_3.chiffre2.Text = chiffre1b
                    calculjeu4_3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculjeu4_3.chiffre1.Text = chiffre2h
                        calculjeu4_3.chiffre2.Text = chiffre1b
                    Else
                        calculjeu4_3.chiffre1.Text = chiffre1b
                        calculjeu4_3.chiffre2.Text = chiffre2h
                    End If
                    calculjeu4_3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculjeu4_3.chiffre1.Text = chiffre2h
                        calculjeu4_3.chiffre2.Text = chiffre1b
                    Else
                        calculjeu4_3.chiffre1.Text = chiffre1b
                        calculjeu4_3.chiffre2.Text = chiffre2h
                    End If
                    calculjeu4_3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculjeu4_3.chiffre1.Text = chiffre2h
                        calculjeu4_3.chiffre2.Text = chiffre1b
                    Else
                        calculjeu4_3.chiffre1.Text = chiffre1b
                        calculjeu4_3.chiffre2.Text = chiffre2h
                    End If
                    calculjeu4_3.signe1.Text = ":"
                End If

                ' Row 2 is filled from chiffre3d and chiffre1g whenever trd3 was set by either
                ' side-neighbour check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculjeu4_3.chiffre3.Text = chiffre3d
                        calculjeu4_3.chiffre4.Text = chiffre1g
                        calculjeu4_3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculjeu4_3.chiffre3.Text = chiffre3d
                            calculjeu4_3.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_3.chiffre3.Text = chiffre1g
                            calculjeu4_3.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculjeu4_3.chiffre3.Text = chiffre3d
                            calculjeu4_3.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_3.chiffre3.Text = chiffre1g
                            calculjeu4_3.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculjeu4_3.chiffre3.Text = chiffre3d
                            calculjeu4_3.chiffre4.Text = chiffre1g
                        Else
                            calculjeu4_3.chiffre3.Text = chiffre1g
                            calculjeu4_3.chiffre4.Text = chiffre3d
                        End If
                        calculjeu4_3.signe2.Text = ":"
                    End If
                End If

                ' Same per-operation ordering as the other third rows, reached only if trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculjeu4_3.chiffre5.Text = chiffre4h
                        calculjeu4_3.chiffre6.Text = chiffre1b
                        calculjeu4_3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculjeu4_3.chiffre5.Text = chiffre4h
                            calculjeu4_3.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_3.chiffre5.Text = chiffre1b
                            calculjeu4_3.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculjeu4_3.chiffre5.Text = chiffre4h
                            calculjeu4_3.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_3.chiffre5.Text = chiffre1b
                            calculjeu4_3.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculjeu4_3.chiffre5.Text = chiffre4h
                            calculjeu4_3.chiffre6.Text = chiffre1b
                        Else
                            calculjeu4_3.chiffre5.Text = chiffre1b
                            calculjeu4_3.chiffre6.Text = chiffre4h
                        End If
                        calculjeu4_3.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same rules as the other two windows, using the trd3 and
                ' trh3 flags.
                If trd3 = 0 Then
                    calculjeu4_3.chiffre3.Text = "/"
                    calculjeu4_3.chiffre4.Text = "/"
                    calculjeu4_3.resultat2.Text = "/"
                    calculjeu4_3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculjeu4_3.chiffre5.Text = "/"
                    calculjeu4_3.chiffre6.Text = "/"
                    calculjeu4_3.resultat3.Text = "/"
                    calculjeu4_3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculjeu4_3.total.Text = "/"
                    calculjeu4_3.total.Enabled = False
                End If

                ' The operand-label rule here matches the other two windows.
                If chiffremultiple = 1 Then
                    calculjeu4_3.m1.Text = nombrechiffre & " x"
                    calculjeu4_3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculjeu4_3.m3.Text = nombrechiffre & " x"
                        calculjeu4_3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculjeu4_3.m5.Text = nombrechiffre & " x"
                        calculjeu4_3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful lock, whichever branch made it, and its new
        ' value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No branch locked the piece, so it returns to triangle22_2's position. Enabled is not
        ' touched here because nothing disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_1.Top = triangle22_2.Top
            triangle22_1.Left = triangle22_2.Left
        End If
    End Sub
End Class
