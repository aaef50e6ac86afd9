' Handles the mouse-up of the draggable piece triangle10_4 inside Panel1. It tries to snap the
' piece next to an already placed piece (placed pieces are the disabled ones with odd suffixes 1,
' 3 or 5). Three anchor layouts are tried in order: to the right of an anchor, to the left of it,
' then below it. After an anchor matches, the code checks the other two edges against neighbours,
' rejects the drop if it lands on another disabled even-suffix piece, and opens a calculseul form
' with one arithmetic line per matched edge. Every rejected drop sends the piece back to
' triangle10_1's position; each accepted drop increments the shared counter compteurtriangle.
Imports System.Media
Imports System.IO.Ports
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The handler reads and writes many class-level fields (trg/trd/trh flags, chiffre* values,
    ''' couleur, couleur1, chiffre, operation, mul). couleur_triangle and chiffrage are called with
    ''' couleur1 or chiffre set just before, and their results are read right after through couleur
    ''' and chiffred/chiffreg/chiffreb, so each call must stay directly after the string it consumes
    ''' is assigned.
    ''' </summary>
    Private Sub triangle10_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_4.MouseUpEvent
        ' A right click swaps this control for triangle10_5. The handler leaves here, so the
        ' placement scan below does not run.
        If e.button = 2 Then
            triangle10_4.Visible = False
            triangle10_5.Visible = True
            triangle10_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag; the middle button leaves _mouseDown as it was
        ' but still runs the placement scan.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Match flags for the three anchor layouts: trg* marks the anchor found, trd* and trh* the
        ' two further neighbours. They are reset on every drop, so a value from an earlier drop
        ' never leaks into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece: g is used against a neighbour's d edge, d against a
        ' neighbour's g edge, and h against a neighbour's b edge. They become the second operand
        ' of each calculation line.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2
        ' Layout 1: look for a placed anchor to the left, so that this piece sits 30 pixels right
        ' of it. Names run from triangle1_1 to triangle61_5, odd suffixes only; for a=10, b=3 the
        ' name is triangle10_3.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                For Each ctrl In Panel1.Controls ' cherche dans chaque controlle
                    If ctrl.Name = triangle Then ' le controlle ouvert a pour nom
                        ' Only disabled pieces count as placed. The drop must also be above socle1
                        ' by at least one piece height; for example, with socle1.Top = 500 and a
                        ' height of 53 the piece's Top must be under 447.
                        If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 keeps everything after the eight letters of
                            ' "triangle", so triangle10_3 gives "coul10_3d". The suffix letter
                            ' picks which edge colour of the anchor is looked up.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels on each axis around the point
                            ' (anchor.Left + 30, anchor.Top). Example: anchor at Left 100, Top 200
                            ' and a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 =
                            ' -5, both in range, so the piece snaps to Left 130, Top 200.
                            If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left + 30) <= 10 And triangle10_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are the only ones accepted for the anchor's d
                                ' edge. Any other code means the first disabled anchor within
                                ' reach rejects the drop at once, even if a later anchor in the
                                ' scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffred holds the value that chiffrage produced from
                                    ' chiffre; it is copied here because the next chiffrage call
                                    ' overwrites it.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour and
                                    ' overlap checks further down compare positions with plain
                                    ' equality, not with a tolerance.
                                    triangle10_4.Top = ctrl.Top
                                    triangle10_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed. That is why the
                                    ' overlap scans below must exclude its own name.
                                    triangle10_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection before any neighbour was matched: the piece goes
                                    ' back to triangle10_1's position and the handler ends. The
                                    ' counter is not incremented.
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour check: a placed piece exactly 30 pixels further right on the same row
        ' must show code 2 or 4 on its g edge. If no such piece exists, trd1 stays 0 and the drop
        ' is still accepted.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                    For Each ctrl2 In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl2.Name = triangle2 Then ' le controlle ouvert a pour nom
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Equality without tolerance works because the anchor snap above
                                ' put this piece on exact grid offsets.
                                If (triangle10_4.Left + 30) = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour cancels the whole drop
                                        ' even though trg1 is already 1. The piece is re-enabled,
                                        ' because the anchor step had disabled it, and the early
                                        ' exit skips both the form and the counter.
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper neighbour check: a placed piece whose Top is 53 pixels smaller at the same Left
        ' must show code 1 or 4 on its b edge; its value is paired with this piece's h edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                    For Each ctrl3 In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl3.Name = triangle3 Then ' le controlle ouvert a pour nom
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If (triangle10_4.Top - 53) = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: any disabled piece with an even suffix (2, 4 or 6) at exactly the same
        ' spot makes the spot taken. The piece goes back and is re-enabled. It runs even when no
        ' anchor matched, but then the piece has not been moved onto a grid spot.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                For Each ctrl4 In Panel1.Controls ' cherche dans chaque controlle
                    If ctrl4.Name = triangle4 Then ' le controlle ouvert a pour nom
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle10_4 itself has an even
                            ' suffix and, once snapped, is disabled at this very position.
                            If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                triangle10_4.Enabled = True
                                triangle10_4.Top = triangle10_1.Top
                                triangle10_4.Left = triangle10_1.Left
                                triangle10_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
      ' Layout 1 accepted: a new calculseul form is opened per drop, Timer2 is started and valide
      ' is set to "1". The anchor pair always fills the first line (chiffre1, chiffre2, signe1).
      If trg1 = 1 Then
            Dim calculseul2 As calculseul
            calculseul2 = New calculseul()
            calculseul2.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves the first line's operands and sign unset on the form.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value per > is placed first. For example, chiffre2d =
                ' 4 against chiffre1g = 7 shows 7 - 4; equal values put this piece's own value
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the operand order is random. Rnd is in [0, 1), so Int(2 * Rnd() + 1) is
                ' 1 or 2; Rnd = 0.6 gives Int(2.2) = 2, which puts this piece's value first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' The second line (chiffre3, chiffre4, signe2) pairs the right neighbour's g value
            ' with this piece's d value. It is filled only when that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If
            ' The third line (chiffre5, chiffre6, signe3) pairs the upper neighbour's b value with
            ' this piece's h value, following the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = ":"
                End If
            End If
            ' Without a right neighbour, the second line shows "/" and its result box is disabled.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            ' Without an upper neighbour, the third line is blanked the same way.
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' When only the anchor line exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If
            ' In multiple mode each filled operand gets a "nombrechiffre x" prefix label. Lines
            ' blanked with "/" get no prefix.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Layout 2 runs only if layout 1 found no anchor. Here the anchor lies to the right, so
        ' this piece sits 30 pixels left of it and its d edge meets the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                    For Each ctrl In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl.Name = triangle Then ' le controlle ouvert a pour nom
                            If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix is "g" here, so the anchor's left edge colour is
                                ' looked up; codes 2 or 4 are accepted.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same 10 pixel tolerance, centred on (anchor.Left - 30,
                                ' anchor.Top). Example: anchor at Left 130 and a drop at Left 95
                                ' give 95 - 100 = -5, which snaps the piece to Left 100.
                                If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left - 30) <= 10 And triangle10_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_4.Top = ctrl.Top
                                        triangle10_4.Left = ctrl.Left - 30
                                        triangle10_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this layout; it is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check: a placed piece exactly 30 pixels further left must show code 3
            ' or 4 on its d edge; its value is later paired with this piece's g value.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                        For Each ctrl2 In Panel1.Controls ' cherche dans chaque controlle
                            If ctrl2.Name = triangle2 Then ' le controlle ouvert a pour nom
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle10_4.Left - 30) = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour check for layout 2, identical to layout 1's, including the early
            ' return on a wrong colour.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                        For Each ctrl3 In Panel1.Controls ' cherche dans chaque controlle
                            If ctrl3.Name = triangle3 Then ' le controlle ouvert a pour nom
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle10_4.Top - 53) = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in layout 1, applied to the snapped position of layout 2.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                    For Each ctrl4 In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl4.Name = triangle4 Then ' le controlle ouvert a pour nom
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Layout 2 form. The first line pairs the anchor's g value (chiffre2g) with this
            ' piece's d value, and the second line pairs chiffre3d with this piece's g value. The
            ' sign and ordering rules match layout 1.
            If trg2 = 1 Then
                Dim calculseul3 As calculseul
                calculseul3 = New calculseul()
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Example for operation 2 here: chiffre2g = 5 and chiffre1d = 3 give 5 first, then
                ' 3, with "-".
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' The second line exists only if the left neighbour matched; trd2 drives both this
                ' branch and the "/" blanking below.
                If trd2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third line reuses chiffre4b from layout 2's upper check, because layout 1
                ' did not run its upper check without an anchor.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules mirror layout 1, keyed on the layout 2 flags.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The prefix labels follow the same rules as layout 1.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Layout 3 runs only if neither horizontal layout matched. The anchor lies directly above,
        ' and this piece sits 53 pixels below it, so this piece's h edge meets the anchor's b
        ' edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)
                    For Each ctrl In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl.Name = triangle Then ' le controlle ouvert a pour nom
                            If ctrl.Enabled = False And triangle10_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b edge colour is looked up here and must be 1 or 4.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The tolerance box is centred on (anchor.Left, anchor.Top + 53).
                                ' Example: anchor at Top 200 and a drop at Top 258 give 258 - 200
                                ' - 53 = 5, in range, so the piece snaps to Top 253.
                                If triangle10_4.Top - ctrl.Top - 53 <= 10 And triangle10_4.Top - ctrl.Top - 53 >= -10 And (triangle10_4.Left - ctrl.Left <= 10 And triangle10_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The exact +53 offset matches the -53 test that layouts 1
                                        ' and 2 use for an upper neighbour, so a piece placed this
                                        ' way is found by later drops.
                                        triangle10_4.Top = ctrl.Top + 53
                                        triangle10_4.Left = ctrl.Left
                                        triangle10_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check for layout 3: a d edge with code 3 or 4 exactly 30 pixels to
            ' the left, stored in chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)
                        For Each ctrl2 In Panel1.Controls ' cherche dans chaque controlle
                            If ctrl2.Name = triangle2 Then ' le controlle ouvert a pour nom
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle10_4.Left - 30) = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour check for layout 3: a g edge with code 2 or 4 exactly 30 pixels to
            ' the right. This layout stores it in chiffre4g and trh3, so the "h" flag here stands
            ' for the right side.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)
                        For Each ctrl3 In Panel1.Controls ' cherche dans chaque controlle
                            If ctrl3.Name = triangle3 Then ' le controlle ouvert a pour nom
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle10_4.Left + 30) = ctrl3.Left And triangle10_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, applied to the snapped position of layout 3.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                    For Each ctrl4 In Panel1.Controls ' cherche dans chaque controlle
                        If ctrl4.Name = triangle4 Then ' le controlle ouvert a pour nom
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Layout 3 form. The first line pairs chiffre2b with this piece's h value, the second
            ' chiffre3d with its g value, and the third chiffre4g with its d value.
            If trg3 = 1 Then
                Dim calculseul4 As calculseul
                calculseul4 = New calculseul()
                calculseul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Example for operation 4: chiffre2b = 2 and chiffre1h = 2 are equal, so > fails
                ' and this piece's value is shown first, with ":".
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2b
                    calculseul4.chiffre2.Text = chiffre1h
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = ":"
                End If
                ' The second line exists only when the left neighbour matched (trd3).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If
                ' The third line exists only when the right neighbour matched (trh3).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4g
                        calculseul4.chiffre6.Text = chiffre1d
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules mirror layouts 1 and 2, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor in any layout: the piece goes back to triangle10_1's position. It was never
        ' disabled on this path, so Enabled is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_4.Top = triangle10_1.Top
            triangle10_4.Left = triangle10_1.Left
        End If
        ' Reached only when no early exit ran, so rejected drops never count. Exactly one of the
        ' three anchor flags can be 1 here, and the counter goes up by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
