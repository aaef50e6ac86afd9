' Handles a mouse release on the piece triangle46_3 among the pieces in Panel1. A right click
' swaps it for triangle46_4. A left release tries to snap it next to a piece that is already
' placed, as long as the touching side carries an accepted colour code. Three placements are tried
' in a fixed order: to the right of a placed piece, then to its left, then on top of it, and each
' later try runs only when the earlier ones found no anchor. After a snap the code checks the
' other neighbours and tests for overlap, then opens a calculseul form with one sum row per
' matched side, built from the touching numbers and the class field operation. Colour and number
' lookups pass through shared class fields into couleur_triangle() and chiffrage(), and every
' rejection moves the piece to where triangle46_2 sits.
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
Imports System.Media.SystemSounds


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle46_3. All three placement attempts write
    ''' into the same class-level flags and number fields, so these are reset before any scan
    ''' starts. Without the reset, a 1 left over from an earlier drop would open a calculation row
    ''' for a side that no longer touches anything.
    ''' </summary>
    Private Sub triangle46_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_3.MouseUpEvent
        ' The right button hides this piece and shows triangle46_4, brought to the front so it is
        ' drawn over the other pieces. The drop tests below do not run for this piece, because the
        ' handler leaves here.
        If e.button = 2 Then
            triangle46_3.Visible = False
            triangle46_4.Visible = True
            triangle46_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any other button except the right one also
        ' falls through to the drop tests, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which anchoring attempt succeeded: right of, left of, or
        ' above a placed piece. The matching trd and trh flags record whether a second and a third
        ' neighbour matched during that same attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own side numbers are 3, 2 and 6. In every attempt chiffre1g is paired with
        ' the number of the piece on its left, chiffre1d with the piece on its right, and
        ' chiffre1b with the piece below it.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 6
        ' First attempt. The code looks for a placed piece whose right-hand slot lies within 10 px
        ' of the drop point. That slot is 30 px to the right of the piece, at the same Top. Names
        ' are built and compared against every control in Panel1, which makes 61 x 3 name lookups,
        ' each over the whole control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 build "triangle12_4". Only the even suffixes 2, 4 and
                ' 6 can be anchors here. The odd suffixes appear only in the overlap test further
                ' down.
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. Only pieces whose Top is above
                        ' socle1.Top minus one piece height (triangle1_1.Height) can act as
                        ' anchors, so pieces lower than that line are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix "triangle". For
                            ' triangle12_4 the key becomes coul12_4d, which names that piece's d
                            ' side. couleur_triangle() is then called, and the code reads its
                            ' answer back from couleur.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' Tolerance box: the vertical offset and the horizontal offset from
                            ' the slot must both lie in -10..10. Example: an anchor at Left 100,
                            ' Top 200 gives a slot at Left 130. A drop at Left 138, Top 195 passes
                            ' with offsets of 8 and -5. A drop at Left 141 fails with an offset of
                            ' 11.
                            If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left + 30) <= 10 And triangle46_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 on the anchor's d side accept this piece. Any
                                ' other code rejects the drop at once, before other anchors are
                                ' examined.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage() receives the same side key through chiffre. The
                                    ' code then reads chiffred, which it relies on chiffrage() to
                                    ' fill for a key ending in d. That value is later paired with
                                    ' chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly onto the slot and is disabled. This
                                    ' lets the neighbour checks that follow, and later drops of
                                    ' other pieces, treat it as placed.
                                    triangle46_3.Top = ctrl.Top
                                    triangle46_3.Left = ctrl.Left + 30
                                    triangle46_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes to triangle46_2's position and
                                    ' the handler ends without opening a form. Enabled is left as
                                    ' it is on this path.
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, the code looks for a placed piece in the slot on its right. That
        ' piece's g side must carry a code from 1 to 4. Otherwise the piece is sent back and
        ' re-enabled so that it can be dragged again.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' Exact equality with no tolerance: the neighbour's Left must be
                                ' exactly 30 more than this piece's snapped Left, and its Top must
                                ' be equal.
                                If triangle46_3.Left + 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre3g holds the right neighbour's number. It is
                                        ' paired with chiffre1d in the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The same kind of check is made for the piece directly below. It reads that piece's h
        ' side and accepts codes 2 and 4. The result goes to chiffre4h, which is paired with
        ' chiffre1b in the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' 53 px is the vertical step between rows used throughout this
                                ' handler. The lower neighbour must sit exactly that far down, at
                                ' exactly the same Left.
                                If triangle46_3.Top + 53 = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test over the odd-suffixed pieces triangle<1..61>_<1, 3 or 5>. If a placed one
        ' sits at exactly the same Top and Left, the drop is undone. The name comparison excludes
        ' triangle46_3 itself, which falls in this range and has just been disabled at this very
        ' spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                ' Enabled is set both before and after the move. The net result is
                                ' a movable piece back at triangle46_2's position, with no form
                                ' and no count.
                                triangle46_3.Enabled = True
                                triangle46_3.Top = triangle46_2.Top
                                triangle46_3.Left = triangle46_2.Left
                                triangle46_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'termine
        If trg1 = 1 Then
            ' Each successful first attempt opens a new calculseul form. The first row is always
            ' filled, and the second and third rows are filled only when trd1 and trh1 are set.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation chooses the sum. 1 is addition in fixed order, 2 is subtraction with the
            ' larger number first, 3 is multiplication in random order, and 4 is division with the
            ' larger number first. Example with operation 1: an anchor number of 5 gives the row 5
            ' + 3.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 against chiffre1g = 3 is written as 5 then 3. With
                ' chiffre2d = 1 the Else branch writes 3 then 1. On equal values the Else branch
                ' runs, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with
                ' equal odds. That draw decides which number is written first. Randomize() reseeds
                ' from the system timer before each draw.
                mul = VB.Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' This uses the same ordering as subtraction, so numbers 6 and 2 give the row 6 :
                ' 2 whichever way round they arrive.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Second row: the right neighbour's chiffre3g against this piece's chiffre1d,
            ' following the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = VB.Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Third row: the lower neighbour's chiffre4h against chiffre1b, following the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = VB.Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour shows "/" in both operands and in its answer box,
            ' and that box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2
            ' for the first row. It goes into m3 to m6 only for the rows whose neighbour matched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when the first found no anchor. The piece goes into the slot 30
        ' px to the left of a placed piece. It reads that piece's g side and accepts codes 1 to 4,
        ' and gauche is set to 1 together with trg2.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' Same ±10 px box, centred on ctrl.Left - 30. Example: an anchor
                                ' at Left 100 gives a slot at Left 70, so a drop from Left 60 to
                                ' 80 passes horizontally.
                                If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left - 30) <= 10 And triangle46_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre2g holds the anchor's number. It is paired with
                                        ' chiffre1d because the anchor touches this piece's right
                                        ' side.
                                        chiffre2g = chiffreg
                                        triangle46_3.Top = ctrl.Top
                                        triangle46_3.Left = ctrl.Left - 30
                                        triangle46_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The rejection here works like the first attempt: the
                                        ' piece is sent back and the handler ends before any
                                        ' neighbour check or form.
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check: an exact match 30 px to the left, reading its d side and
            ' accepting codes 1 or 4. The result goes into chiffre3d and is later paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle46_3.Left - 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, the same as in the first attempt, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle46_3.Top + 53 = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test, the same as after the first attempt. It runs even when no anchor was
            ' found, and in that case it compares against the unsnapped drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second attempt. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b. Each row is
            ' ordered by operation in the same way as the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = VB.Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = VB.Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = VB.Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked with "/" and disabled, exactly as in the
                ' first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side attempt found an anchor. The piece is placed 53 px
        ' above a placed piece. It reads that piece's h side and accepts codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' The offset is measured against ctrl.Top - 53. Example: an anchor
                                ' at Top 300 gives a slot at Top 247. A drop at Top 240 gives 240
                                ' - 300 + 53 = -7, which is inside the box.
                                If triangle46_3.Top - ctrl.Top + 53 <= 10 And triangle46_3.Top - ctrl.Top + 53 >= -10 And triangle46_3.Left - ctrl.Left <= 10 And triangle46_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        ' chiffre2h holds the number of the piece below, and it is
                                        ' paired with chiffre1b in the first row.
                                        chiffre2h = chiffreh
                                        triangle46_3.Top = ctrl.Top - 53
                                        triangle46_3.Left = ctrl.Left
                                        triangle46_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the raised piece: an exact match 30 px to the left, reading its d
            ' side and accepting codes 1 or 4. The code stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle46_3.Left - 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour check: an exact match 30 px to the right, accepting codes 1 to 4 on
            ' its g side. The code stores chiffreg into chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle46_3.Left + 30 = ctrl3.Left And triangle46_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test, as in the other two attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third attempt. Row one pairs chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g, using the same ordering rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = VB.Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = VB.Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1. It uses chiffre4h against chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = VB.Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking of the missing rows and of the total follows the same rules as the
                ' other two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle goes up by one for each drop that anchored the piece and reached this
        ' point, and the new value is shown in compteur. Every early exit above skips the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor, so the piece is put back at triangle46_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_3.Top = triangle46_2.Top
            triangle46_3.Left = triangle46_2.Left
        End If
    End Sub
End Class
